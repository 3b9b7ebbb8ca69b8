/*
 * A straight segment drawn with a fixed dash pattern and line weight. ConvertToDxf turns it into a
 * DxfLine and registers a line type named "Dashed" in the target model the first time one is
 * needed. Mirror, Rotate and Translate each return a new OrientationLine whose two end points are
 * transformed, while the pattern and weight are carried over unchanged.
 */
using System.Drawing;

using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;


using WPSMaker.Util;


namespace WPSMaker.Domain.JointDesign.Segment
{
    /// <summary>
    /// The line, that reeds the orientation of the joint.
    /// </summary>
    internal class OrientationLine : ISegment
    {
        /// <summary>
        /// Written to DxfLine.LineWeight in ConvertToDxf whenever LineWeight is not null.
        /// </summary>
        private const short orientationLineWeight = 10;

        /// <summary>
        /// Follows the DXF line type convention that positive entries are dashes and negative
        /// entries are gaps, so the pattern is dash 2, gap 1, dash 1, gap 1. This single static
        /// array is shared by every instance, so changing an element changes the pattern of all
        /// orientation lines.
        /// </summary>
        private static readonly double[] orientationLineLengths = new double[] { 2.0, -1.0, 1.0, -1.0 };


        // --------------------------------------------------------------------
        /// <summary>
        /// Default ctor.
        /// </summary>
        public OrientationLine()
        {
            // Beginning and End stay at the default PointF (0,0). The transform methods build on
            // this constructor and then assign their own values.
            LineWeight = orientationLineWeight;
            LineLengths = orientationLineLengths;
        }


        /// <summary>
        /// (beginning, end) constructor.
        /// </summary>
        public OrientationLine(PointF beginning, PointF end)
        {
            Beginning = beginning;
            End = end;
            LineWeight = orientationLineWeight;
            LineLengths = orientationLineLengths;
        }


        public PointF Beginning { get; set; }
        public PointF End { get; set; }
        /// <summary>
        /// A null LineLengths skips the line type entirely, and a null LineWeight leaves the
        /// DxfLine weight untouched.
        /// </summary>
        public double[] LineLengths { get; set; }
        public short? LineWeight { get; set; }


        // --------------------------------------------------------------------
        public DxfEntity ConvertToDxf(DxfModel model)
        {
            var result = new DxfLine(Beginning.ToDxfPoint(), 
                                    End.ToDxfPoint());

            if (LineLengths != null) 
            {
                // The name is fixed. The first line converted into a model defines the pattern,
                // and later lines reuse that entry even if their LineLengths differ.
                var lineType = "Dashed";
                if (!model.LineTypes.Contains(lineType))
                {
                    var lt = new DxfLineType(lineType, LineLengths);
                    model.LineTypes.Add(lt);
                }

                // The lookup by name always succeeds here because the entry was added just above
                // if it was missing.
                result.LineType = model.LineTypes[lineType];

            }

            if (LineWeight != null) 
            {
                // The cast from short? is reached only after the null check.
                result.LineWeight = (short)LineWeight;
            }

            return result;
        }


        // --------------------------------------------------------------------
        ISegment ISegment.Mirror(double a, double b, double c)
        {
            // The interface implementations forward to the public methods, which return the
            // concrete OrientationLine type.
            return Mirror(a, b, c);
        }


        // --------------------------------------------------------------------
        ISegment ISegment.Rotate(double angle)
        {
            return Rotate(angle);
        }

        // --------------------------------------------------------------------
        ISegment ISegment.Translate(PointF delta)
        {
            return Translate(delta);
        }

        // --------------------------------------------------------------------
        public OrientationLine Mirror(double a, double b, double c)
        {
            // The source line is left unchanged. The LineLengths array reference is copied, not
            // the array, so both lines share it.
            return new OrientationLine
            {
                Beginning = Beginning.Mirror(a, b, c),
                End = End.Mirror(a, b, c),
                LineLengths = LineLengths,
                LineWeight = LineWeight
            };
        }


        // --------------------------------------------------------------------
        public OrientationLine Rotate(double angle)
        {
            return new OrientationLine
            {
                Beginning = Beginning.Rotate(angle),
                End = End.Rotate(angle),
                LineLengths = LineLengths,
                LineWeight = LineWeight
            };
        }


        // --------------------------------------------------------------------
        public OrientationLine Translate(PointF delta)
        {
            return new OrientationLine
            {
                Beginning = Beginning.Translate(delta),
                End = End.Translate(delta),
                LineLengths = LineLengths,
                LineWeight = LineWeight
            };
        }


        // --------------------------------------------------------------------
        public virtual void UpdateBoundingBox(BoundingBox3 boundingBox3)
        {
        }
    } // public class OrientationLine
} // namespace
