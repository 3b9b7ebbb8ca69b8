/*
 * A straight measurement between two points that converts to a DXF aligned dimension. Its line is
 * offset sideways by Distance, and Above chooses the side. Each transform returns a new instance
 * and leaves this one unchanged.
 */
using System;
using System.Drawing;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Math;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    class AlignedDimension : IDimension
    {
        public bool Above { get; set; }
        public double Distance { get; set; }
        public PointF Point1 { get; set; }
        public PointF Point2 { get; set; }

        /// <summary>
        /// The dimension line ends up parallel to Point1-Point2 and passes through the midpoint
        /// shifted along the normal computed below.
        /// </summary>
        public DxfDimension ConvertToDxf(DxfModel model)
        {
            var dimension = new DxfDimension.Aligned(model.DefaultDimensionStyle);
            dimension.ExtensionLine1StartPoint = Point1.ToDxfPoint3D();
            dimension.ExtensionLine2StartPoint = Point2.ToDxfPoint3D();
            dimension.DimensionLineLocation = new Point3D((Point1.X + Point2.X) / 2, (Point1.Y + Point2.Y) / 2, 0);

            // The offset uses the unit left normal of Point1 to Point2, which is the direction
            // turned a quarter turn counter-clockwise; it is reversed when Above is false. For
            // example, (0,0) to (10,0) with Distance 3 gives a line through (5,3) if Above, else
            // through (5,-3).
            var deltaX = dimension.ExtensionLine2StartPoint.X - dimension.ExtensionLine1StartPoint.X;
            var perpendicular = new PointF(-(float)(dimension.ExtensionLine2StartPoint.Y - dimension.ExtensionLine1StartPoint.Y), (float)deltaX).Normalize();
            var x = (dimension.ExtensionLine1StartPoint.X + dimension.ExtensionLine2StartPoint.X) / 2;
            var y = (dimension.ExtensionLine1StartPoint.Y + dimension.ExtensionLine2StartPoint.Y) / 2;

            var xa = perpendicular.X * Distance;
            var ya = perpendicular.Y * Distance;
            if (!Above)
            {
                xa *= -1;
                ya *= -1;
            }

            dimension.DimensionLineLocation = new Point3D(x + xa, y + ya, 0);
            return dimension;
        }

        /// <summary>
        /// Mirror, Rotate and Translate carry Above and Distance over to the result; Mirror
        /// inverts Above because a reflection reverses which side is counter-clockwise.
        /// </summary>
        public IDimension Mirror(double a, double b, double c)
        {
            return new AlignedDimension
            {
                Above = !Above,
                Distance = Distance,
                Point1 = Point1.Mirror(a, b, c),
                Point2 = Point2.Mirror(a, b, c)
            };
        }

        /// <summary>
        /// Rotation and translation preserve orientation, so Above is carried over unchanged.
        /// </summary>
        public IDimension Rotate(double angle)
        {
            return new AlignedDimension
            {
                Above = Above,
                Distance = Distance,
                Point1 = Point1.Rotate(angle),
                Point2 = Point2.Rotate(angle)
            };
        }

        public IDimension Translate(PointF delta)
        {
            return new AlignedDimension
            {
                Above = Above,
                Distance = Distance,
                Point1 = Point1.Translate(delta),
                Point2 = Point2.Translate(delta)
            };
        }
    }
}
