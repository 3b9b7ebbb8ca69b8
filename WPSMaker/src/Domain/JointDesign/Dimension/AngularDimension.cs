/*
 * An angle measured at Center between the rays toward Point1 and Point2. It converts to a DXF
 * three-point angular dimension whose arc passes at Radius from the vertex. Mirror, Rotate and
 * Translate build new instances with transformed points and copy Radius and ExtensionLineGap.
 */
using System;
using System.Drawing;
using WPSMaker.Util;
using WW.Cad.Model;
using WW.Cad.Model.Entities;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    class AngularDimension : IDimension
    {
        public AngularDimension(PointF center, PointF point1, PointF point2)
        {
            Center = center;
            Point1 = point1;
            Point2 = point2;
        }

        public PointF Center { get; private set; }
        public double ExtensionLineGap { get; set; }
        public PointF Point1 { get; private set; }
        public PointF Point2 { get; private set; }
        public double Radius { get; set; }

        /// <summary>
        /// Takes the absolute difference of the two atan2 ray angles without wrapping, so it can
        /// exceed pi. For example, rays at 45 and 135 degrees give pi/2.
        /// </summary>
        public double Value
        {
            get { return Math.Abs(Math.Atan2(Point2.Y - Center.Y, Point2.X - Center.X) - Math.Atan2(Point1.Y - Center.Y, Point1.X - Center.X)); }
        }

        public DxfDimension ConvertToDxf(DxfModel model)
        {
            var dimension = new DxfDimension.Angular3Point(model.DefaultDimensionStyle);
            dimension.AngleVertex = Center.ToDxfPoint3D();

            var e1 = new PointF(Point1.X - Center.X, Point1.Y - Center.Y);
            var l1 = e1.Length();
            e1.X /= l1;
            e1.Y /= l1;
            var e2 = new PointF(Point2.X - Center.X, Point2.Y - Center.Y);
            var l2 = e2.Length();
            e2.X /= l2;
            e2.Y /= l2;

            dimension.ExtensionLine1StartPoint = Point1.ToDxfPoint3D();
            dimension.ExtensionLine2StartPoint = Point2.ToDxfPoint3D();
            // ExtensionLineGap is applied as a per-dimension override of the style's extension
            // line offset.
            dimension.DimensionStyleOverrides.ExtensionLineOffset = ExtensionLineGap;

            // alpha is the bisector: Point1's angle plus half of the normalized sweep toward
            // Point2. For example, 45 and 135 degrees give 90 degrees, so with Center at the
            // origin and Radius 12 the arc point is (0, 12).
            var alpha = Math.Atan2(Point1.Y - Center.Y, Point1.X - Center.X) + AngleOperations.NormalizeAngleRad(Math.Atan2(Point2.Y - Center.Y, Point2.X - Center.X) - Math.Atan2(Point1.Y - Center.Y, Point1.X - Center.X)) / 2;
            dimension.DimensionLineArcPoint = new WW.Math.Point3D(
                Radius * Math.Cos(alpha) + Center.X,
                Radius * Math.Sin(alpha) + Center.Y, 0);
            return dimension;
        }

        /// <summary>
        /// Point1 and Point2 are swapped because a reflection reverses the turning direction. The
        /// swap keeps the sweep from the first point to the second on the same side.
        /// </summary>
        public IDimension Mirror(double a, double b, double c)
        {
            return new AngularDimension(Center.Mirror(a, b, c), Point2.Mirror(a, b, c), Point1.Mirror(a, b, c))
            {
                Radius = Radius,
                ExtensionLineGap = ExtensionLineGap
            };
        }

        public IDimension Rotate(double angle)
        {
            return new AngularDimension(Center.Rotate(angle), Point1.Rotate(angle), Point2.Rotate(angle))
            {
                Radius = Radius,
                ExtensionLineGap = ExtensionLineGap
            };
        }

        public IDimension Translate(PointF delta)
        {
            return new AngularDimension(Center.Translate(delta), Point1.Translate(delta), Point2.Translate(delta))
            {
                Radius = Radius,
                ExtensionLineGap = ExtensionLineGap
            };
        }
    }
}
