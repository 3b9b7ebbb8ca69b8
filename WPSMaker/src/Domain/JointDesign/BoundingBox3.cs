using System.Drawing;

using System.Windows;


namespace WPSMaker.Domain.JointDesign
{
    /// <summary>
    /// Axis aligned bounding box in 3 dimensions (x, y and z)
    /// </summary>
    public class BoundingBox3
    {
        // --------------------------------------------------------------------
        /// <summary>
        /// Default constructor, initializes corners on  min and max values.
        /// </summary>
        public BoundingBox3()
        {
            // Starting from inverted infinities makes the first Update set both corners to that
            // point; an untouched box keeps infinite corners, so Size() is not meaningful until
            // one point is added.
            Corner1 = new Point3(double.PositiveInfinity, 
                                double.PositiveInfinity, 
                                double.PositiveInfinity);

            Corner2 = new Point3(double.NegativeInfinity,
                                double.NegativeInfinity,
                                double.NegativeInfinity);
        }


        /// <summary>
        /// Corner min x,y and z
        /// </summary>
        public Point3 Corner1 { get; set; }

        
        /// <summary>
        /// Corner max x, y and z
        /// </summary>
        public Point3 Corner2 { get; set; }


        /// <summary>
        /// The geometrical size of the bounding box.
        /// </summary>
        public double Size()
        {
            // Size is measured with DistanceInf, so it is based on the box extents rather than a
            // Euclidean diagonal.
            return Point3.DistanceInf(Corner1, Corner2);
        }


        public void Update(Point3 p)
        {
            Corner1.X = System.Math.Min(Corner1.X, p.X);
            Corner1.Y = System.Math.Min(Corner1.Y, p.Y);
            Corner1.Z = System.Math.Min(Corner1.Z, p.Z);

            Corner2.X = System.Math.Max(Corner2.X, p.X);
            Corner2.Y = System.Math.Max(Corner2.Y, p.Y);
            Corner2.Z = System.Math.Max(Corner2.Z, p.Z);
        }

        public void Update(PointF p)
        {
            Corner1.X = System.Math.Min(Corner1.X, p.X);
            Corner1.Y = System.Math.Min(Corner1.Y, p.Y);
            // A 2D point is treated as lying at z = 0, so 2D updates stretch the box to include
            // the z = 0 plane.
            Corner1.Z = System.Math.Min(Corner1.Z, 0);

            Corner2.X = System.Math.Max(Corner2.X, p.X);
            Corner2.Y = System.Math.Max(Corner2.Y, p.Y);
            Corner2.Z = System.Math.Max(Corner2.Z, 0);
        }
    } // public class BoundingBox3
} // namespace
