// Stand-in for the outside DXF library's math types (namespaces WW.Math and WW.Math.Geometry):
// only what WPSMaker uses, written for this build.
namespace WW.Math
{
    /// <summary>A point in the XY plane.</summary>
    public struct Point2D
    {
        public double X;
        public double Y;

        public Point2D(double x, double y)
        {
            X = x;
            Y = y;
        }
    }

    /// <summary>A point in space.</summary>
    public struct Point3D
    {
        public double X;
        public double Y;
        public double Z;

        public Point3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }
    }

    /// <summary>A direction or a set of per-axis factors.</summary>
    public struct Vector3D
    {
        public double X;
        public double Y;
        public double Z;

        public Vector3D(double x, double y, double z)
        {
            X = x;
            Y = y;
            Z = z;
        }
    }
}

namespace WW.Math.Geometry
{
    /// <summary>
    /// Axis-aligned box. Corner1 holds the minimum and Corner2 the maximum of every coordinate;
    /// a box that holds no point yet reports both corners at the origin.
    /// </summary>
    public class Bounds3D
    {
        private double minX = double.PositiveInfinity, minY = double.PositiveInfinity, minZ = double.PositiveInfinity;
        private double maxX = double.NegativeInfinity, maxY = double.NegativeInfinity, maxZ = double.NegativeInfinity;

        internal bool Initialized
        {
            get { return minX <= maxX; }
        }

        public Point3D Corner1
        {
            get { return Initialized ? new Point3D(minX, minY, minZ) : new Point3D(); }
        }

        public Point3D Corner2
        {
            get { return Initialized ? new Point3D(maxX, maxY, maxZ) : new Point3D(); }
        }

        internal void Update(Point3D p)
        {
            if (double.IsNaN(p.X) || double.IsNaN(p.Y) || double.IsNaN(p.Z)
                || double.IsInfinity(p.X) || double.IsInfinity(p.Y) || double.IsInfinity(p.Z))
            {
                return;
            }

            minX = System.Math.Min(minX, p.X);
            minY = System.Math.Min(minY, p.Y);
            minZ = System.Math.Min(minZ, p.Z);
            maxX = System.Math.Max(maxX, p.X);
            maxY = System.Math.Max(maxY, p.Y);
            maxZ = System.Math.Max(maxZ, p.Z);
        }
    }
}
