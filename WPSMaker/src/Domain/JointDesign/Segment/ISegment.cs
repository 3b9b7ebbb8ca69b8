using global::System.Drawing;
using WW.Cad.Model;
using WW.Cad.Model.Entities;

namespace WPSMaker.Domain.JointDesign.Segment
{
    /// <summary>
    /// Geometric piece of a joint outline, either transformed or exported to a DXF model.
    /// </summary>
    public interface ISegment
    {
        /// <summary>
        /// Start point of the segment; a polyline uses its first vertex order.
        /// </summary>
        PointF Beginning { get; }

        PointF End { get; }

        /// <summary>
        /// Mirror straight line, y = a + m*(x-a), m = tan(b), and c adds with dimension
        /// </summary>
        /// <param name="a">Intersecting x position</param>
        /// <param name="b">Angle with positive x axis in rad</param>
        /// <param name="c">Increase dimension</param>
        /// <returns></returns>
        ISegment Mirror(double a, double b, double c);

        /// <summary>
        /// Rotate line
        /// </summary>
        /// <param name="angle">Angle in rad</param>
        /// <returns></returns>
        ISegment Rotate(double angle);

        /// <summary>
        /// Translate line
        /// </summary>
        /// <param name="delta">x,y</param>
        /// <returns></returns>
        ISegment Translate(PointF delta);

        /// <summary>
        /// Convert segment to Dxf entity
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        DxfEntity ConvertToDxf(DxfModel model);

        /// <summary>
        /// Enlarges the given box to include this segment; the segment itself is not changed.
        /// </summary>
        void UpdateBoundingBox(BoundingBox3 boundingBox3);
    }
}
