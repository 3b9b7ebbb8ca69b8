/*
 * Describes one labeled curve of a weld buildup drawing as path markup text, with its label placed
 * at the middle point and a string identifier.
 */
using System;
namespace WPSMaker.Domain
{
    public class WeldBuildupSegment
    {
        public WeldBuildupSegment()
        {
        }
        /// <summary>
        /// Needs at least three points. A fresh GUID string becomes the Uid, and the label sits at
        /// points[1].
        /// </summary>
        public WeldBuildupSegment(System.Windows.Point[] points, string label)
        {
            Uid = System.Guid.NewGuid().ToString();
            Path = WeldBuildupSegment.CreateCardinalSplinePathString(points);
            Label = label;
            LabelPosX = points[1].X;
            LabelPosY = points[1].Y;
        }
        /// <summary>
        /// Same as the other constructor but keeps a given Uid.
        /// </summary>
        public WeldBuildupSegment(string uid, System.Windows.Point[] points, string label)
        {
            Uid = uid;
            Path = WeldBuildupSegment.CreateCardinalSplinePathString(points);
            Label = label;
            LabelPosX = points[1].X;
            LabelPosY = points[1].Y;
        }
        public string Label { get; set; }
        public double LabelPosX { get; set; }
        public double LabelPosY { get; set; }
        public string Path { get; set; }
        public string Uid { get; set; }
        public static string CreateCardinalSplinePathString(System.Windows.Point[] points)
        {
            // Control point of a quadratic curve that passes through points[1] at its middle.
            // Since B(0.5) = 0.25·P0 + 0.5·C + 0.25·P2, it follows that C = 2·P1 − 0.5·(P0 + P2).
            // For (0,0), (1,1), (2,0) this gives C = (1,2) and the text "M 0 0 Q 1 2 2 0".
            double middlePointX = (2.0 * points[1].X - 0.5 * (points[0].X + points[2].X));
            double middlePointY = (2.0 * points[1].Y - 0.5 * (points[0].Y + points[2].Y));
            // InvariantCulture keeps a dot as the decimal separator in any user locale, so the
            // path text reads the same everywhere.
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "M {0} {1} Q {2} {3} {4} {5}", points[0].X, points[0].Y, middlePointX, middlePointY, points[2].X, points[2].Y);
        }
        public static string CreateLinePathString(System.Windows.Point[] points)
        {
            // Straight segment from points[0] to points[1]; any further points are ignored.
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "M {0} {1} L {2} {3}", points[0].X, points[0].Y, points[1].X, points[1].Y);
        }
    }
}
