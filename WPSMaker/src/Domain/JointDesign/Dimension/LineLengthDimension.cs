/*
 * Labels a Line segment's length with a DXF aligned dimension, offset from the segment by Distance
 * on the side chosen by Above. Each transform returns a new instance built from the transformed
 * Line.
 */
using System.Drawing;
using WPSMaker.Domain.JointDesign.Segment;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    class LineLengthDimension : IDimension
    {
        public LineLengthDimension(Line line)
        {
            Line = line;
        }

        public bool Above { get; set; }
        public double Distance { get; set; }
        public Line Line { get; private set; }

        /// <summary>
        /// Formats the length with ToString, so the text follows the current culture's number
        /// format.
        /// </summary>
        public string Value
        {
            get { return Line.Length.ToString(); }
        }

        public DxfDimension ConvertToDxf(DxfModel model)
        {
            var dimension = new DxfDimension.Aligned(model.DefaultDimensionStyle);
            dimension.ExtensionLine1StartPoint = Line.Beginning.ToDxfPoint3D();
            dimension.ExtensionLine2StartPoint = Line.End.ToDxfPoint3D();

            var deltaX = Line.End.X - Line.Beginning.X;
            // This is the unit left normal of the segment direction. For a segment from (0,0) to
            // (0,4) it is (-1,0), so Distance 2 puts the line through (-2,2) with Above and
            // through (2,2) without.
            var perpendicular = new PointF(-(Line.End.Y - Line.Beginning.Y), deltaX).Normalize();
            var x = (Line.Beginning.X + Line.End.X) / 2;
            var y = (Line.Beginning.Y + Line.End.Y) / 2;
            
            var xa = perpendicular.X * (float)Distance;
            var ya = perpendicular.Y * (float)Distance;
            if (!Above)
            {
                xa *= -1;
                ya *= -1;
            }

            dimension.DimensionLineLocation = new WW.Math.Point3D(x + xa, y + ya, 0);
            return dimension;
        }

        /// <summary>
        /// Above is inverted because a reflection swaps which side lies to the left of the segment
        /// direction.
        /// </summary>
        public IDimension Mirror(double a, double b, double c)
        {
            return new LineLengthDimension(Line.Mirror(a, b, c)) { Distance = Distance, Above = !Above };
        }

        public IDimension Rotate(double angle)
        {
            return new LineLengthDimension(Line.Rotate(angle)) { Distance = Distance, Above = Above };
        }

        public IDimension Translate(PointF delta)
        {
            return new LineLengthDimension(Line.Translate(delta)) { Distance = Distance, Above = Above };
        }
    }
}
