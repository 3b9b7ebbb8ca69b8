using WW.Cad.Model;
using WW.Cad.Model.Entities;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    /// <summary>
    /// Common interface for all dimensions in joint design
    /// </summary>
    public interface IDimension
    {
        /// <summary>
        /// Mirror dimension line, y = a + m*(x-a), m = tan(b), and c adds with dimension
        /// </summary>
        /// <param name="a">Intersecting x position</param>
        /// <param name="b">Angle with positive x axis in rad</param>
        /// <param name="c">Increase dimension</param>
        /// <returns></returns>
        IDimension Mirror(double a, double b, double c);

        /// <summary>
        /// Rotate dimension line
        /// </summary>
        /// <param name="angle">Angle in rad</param>
        /// <returns></returns>
        IDimension Rotate(double angle);

        /// <summary>
        /// Translate dimension line
        /// </summary>
        /// <param name="delta">x,y</param>
        /// <returns></returns>
        IDimension Translate(global::System.Drawing.PointF delta);

        /// <summary>
        /// Convert dimension line to Dxf dimension
        /// </summary>
        /// <param name="model"></param>
        /// <returns></returns>
        DxfDimension ConvertToDxf(DxfModel model);
    }
}
