/*
 * A chain of vertices, each with a position and a bulge, that can be marked as closed.
 * ConvertToDxf emits one DxfLwPolyline that keeps the vertex order and passes each bulge through.
 * Mirror, Rotate and Translate build a new polyline by transforming every vertex in order and
 * copying IsClosed. UpdateBoundingBox widens a box using only the vertex positions.
 */
using System.Collections.Generic;

using System.Drawing;

using System.Linq;

using WW.Cad.Model;
using WW.Cad.Model.Entities;

using WPSMaker.Util;


namespace WPSMaker.Domain.JointDesign.Segment
{
    public class PolyLine : ISegment
    {
        // --------------------------------------------------------------------
        public PolyLine()
        {
            // The list is created here and its setter is private. Callers fill or edit it but
            // cannot replace it, so it is never null.
            Vertices = new List<Vertex>();
        }


        // --------------------------------------------------------------------
        // Read only properties.
        public PointF Beginning
        {
            get
            {
                // On an empty polyline, FirstOrDefault yields null and Beginning becomes
                // PointF.Empty, which is (0,0).
                var vertex = Vertices.FirstOrDefault();
                if (vertex == null)
                {
                    return System.Drawing.PointF.Empty;
                }
                else 
                {
                    return vertex.Position;
                }
            }
        } // Beginning


        public PointF End
        {
            get
            {
                // This mirrors Beginning. With no vertices, End is (0,0); with a single vertex,
                // Beginning and End are the same point.
                Vertex v = this.Vertices.LastOrDefault();
                if (v == null)
                {
                    return System.Drawing.PointF.Empty;
                }
                else 
                {
                    return v.Position;
                }
            }
        }


        // --------------------------------------------------------------------
        public bool IsClosed { get; set; }
        public List<Vertex> Vertices { get; private set; }


        // --------------------------------------------------------------------
        public DxfEntity ConvertToDxf(DxfModel model)
        {
            var result = new DxfLwPolyline();
            // Closure is expressed through the flag, so the first vertex is not repeated at the
            // end of the list.
            result.Closed = IsClosed;

            foreach (var vertex in Vertices)
            {
                result.Vertices.Add(
                    new DxfLwPolyline.Vertex(vertex.Position.ToDxfPoint(), vertex.Bulge));
            }

            return result;
        }


        // --------------------------------------------------------------------
        public ISegment Mirror(double a, double b, double c)
        {
            // Each transform leaves this instance unchanged and returns a fresh polyline. How a
            // single vertex and its bulge transform is decided by the Vertex methods.
            var result = new PolyLine();
            foreach (var vertex in Vertices)
            {
                result.Vertices.Add(vertex.Mirror(a, b, c));
            }

            result.IsClosed = IsClosed;
            return result;
        }


        // --------------------------------------------------------------------
        public ISegment Rotate(double angle)
        {
            var result = new PolyLine();
            foreach (var vertex in Vertices)
            {
                result.Vertices.Add(vertex.Rotate(angle));
            }

            result.IsClosed = IsClosed;
            return result;
        }


        // --------------------------------------------------------------------
        public ISegment Translate(System.Drawing.PointF delta)
        {
            var result = new PolyLine();
            foreach (var vertex in Vertices)
            {
                result.Vertices.Add(vertex.Translate(delta));
            }

            result.IsClosed = IsClosed;
            return result;
        }


        // --------------------------------------------------------------------
        public void UpdateBoundingBox(BoundingBox3 boundingBox3)
        {
            foreach (var vertex in Vertices)
            {
                // Bulge is ignored here, so only the vertex points count. The PointF overload of
                // Update also stretches the box's Z range to include 0.
                boundingBox3.Update(vertex.Position);
            }
        }
    } // class PolyLine
} // namespace
