/*
 * Holds one polyline vertex: a 2D position plus a bulge value. Mirror, Rotate and Translate each
 * return a new Vertex and leave the original unchanged, while the point math is done by PointF
 * helpers.
 */
using System.Drawing;

using WW.Cad.Model;
using WW.Math;

using WPSMaker.Util;


namespace WPSMaker.Domain.JointDesign.Segment
{
    public class Vertex
    {
        public Vertex(){}


        /// <summary>
        /// A bulge of 0, the default, means a straight segment to the next vertex.
        /// </summary>
        public Vertex(PointF position, double bulge = 0)
        {
            Position = position;
            Bulge = bulge;
        }

        /// <remarks>
        /// Allows a fast creation of a polyline ring, enclosing a circle
        /// to be used in joint design definition.
        /// </remarks>
        public double Bulge { get; set; }
        public PointF Position { get; set; }


        /// <summary>
        /// Only the position is converted, and the bulge is not part of the resulting Point3D.
        /// </summary>
        public Point3D ConvertToDxf(DxfModel model)
        {
            return Position.ToDxfPoint3D();
        }


        public Vertex Mirror(double a, double b, double c)
        {
            // The bulge's sign gives the arc's turning direction, and a reflection reverses it.
            // Rotation and translation keep that direction, so they copy the bulge unchanged.
            return new Vertex
            {
                Bulge = -1.0 * Bulge,
                Position = Position.Mirror(a, b, c)
            };
        }


        public Vertex Rotate(double angle)
        {
            return new Vertex
            {
                Position = Position.Rotate(angle),
                Bulge = Bulge,
            };
        }


        public Vertex Translate(System.Drawing.PointF delta)
        {
            return new Vertex
            {
                Position = Position.Translate(delta),
                Bulge = Bulge,
            };
        }
    } // class Vertex
} // namespace
