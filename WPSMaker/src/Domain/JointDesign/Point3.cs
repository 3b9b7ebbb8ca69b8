namespace WPSMaker.Domain.JointDesign
{
    /// <summary>
    /// A point in 3 dimensions (x, y and z), serialized with the joint drawing.
    /// </summary>
    public class Point3
    {
        public Point3()
        {
        }

        public Point3(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }

        public double X { get; set; }

        public double Y { get; set; }

        public double Z { get; set; }

        /// <summary>
        /// Distance in the maximum norm: the largest of the differences along x, y and z.
        /// </summary>
        public static double DistanceInf(Point3 a, Point3 b)
        {
            return System.Math.Max(System.Math.Abs(a.X - b.X),
                System.Math.Max(System.Math.Abs(a.Y - b.Y), System.Math.Abs(a.Z - b.Z)));
        }
    } // public class Point3
} // namespace
