using System;
using System.Drawing;
using WW.Math;

namespace WPSMaker.Util {
    public static class PointExtensions {
        public static float Distance(this PointF p, PointF otherPoint) {
            double dx = otherPoint.X - p.X;
            double dy = otherPoint.Y - p.Y;

            return (float)Math.Sqrt(dx*dx + dy*dy);
        }

        public static float Length(this PointF p) {
            return (float)Math.Sqrt(p.X*p.X + p.Y*p.Y);
        }

        public static PointF Middle(PointF p1, PointF p2) {
            return new PointF((p1.X + p2.X)/2, (p1.Y + p2.Y)/2);
        }

        /// <summary>
        ///   Mirror the point on the given line.
        /// </summary>
        /// <param name="point"> The point to mirror. </param>
        /// <param name="a"> The x coefficient of the line. </param>
        /// <param name="b"> The y coefficient of the line. </param>
        /// <param name="c"> The line constant. </param>
        /// <returns> The mirrored point. </returns>
        public static PointF Mirror(this PointF point, double a, double b, double c) {
            PointF result = new PointF();

            // x0 and y0 are the foot of the perpendicular from the point to the line. The result is
            // that foot plus the point's offset from it, e.g. foot (2,0) and point (2,3) give
            // (2,-3).
            var x1 = -a*point.Y + b*point.X;
            // If a and b are both zero, this divides by zero and the result is infinite or NaN.
            var x0 = 1.0/(a*a + b*b)*(-a*c + b*x1);

            double y0;
            // A zero b would make the general formula divide by zero. With b == 0, x1 is
            // -a*point.Y, so y0 equals point.Y.
            if(b == 0) {
                y0 = -(-b*x0 + x1)/a;
            }
            else {
                y0 = -(a*x0 + c)/b;
            }

            var deltaX = point.X - x0;
            var deltaY = point.Y - y0;

            result.X = (float)(x0 - deltaX);
            result.Y = (float)(y0 - deltaY);

            return result;
        }

        /// <summary>
        /// A zero-length point divides 0 by 0 and gives NaN coordinates.
        /// </summary>
        public static PointF Normalize(this PointF point) {
            var length = point.Length();
            return new PointF(point.X/length, point.Y/length);
        }

        /// <summary>
        /// The angle is in radians, counterclockwise about the origin. For example, (1,0) rotated
        /// by π/2 gives about (0,1).
        /// </summary>
        public static PointF Rotate(this PointF point, double angle) {
            return new PointF {
                X = (float)(point.X*Math.Cos(angle) - point.Y*Math.Sin(angle)),
                Y = (float)(point.X*Math.Sin(angle) + point.Y*Math.Cos(angle))
            };
        }

        public static Point2D ToDxfPoint(this PointF point) {
            return new Point2D(point.X, point.Y);
        }

        public static Point3D ToDxfPoint3D(this PointF point) {
            return new Point3D(point.X, point.Y, 0);
        }

        public static PointF Translate(this PointF point, PointF delta) {
            return Translate(point, delta.X, delta.Y);
        }

        public static PointF Translate(this PointF point, float x, float y) {
            return new PointF {X = point.X + x, Y = point.Y + y};
        }
    }
}
