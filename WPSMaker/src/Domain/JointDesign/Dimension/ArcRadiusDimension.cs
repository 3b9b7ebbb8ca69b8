/*
 * A radius label for an arc segment that converts to a DXF radial dimension. Each transform
 * delegates to the Arc's own Mirror, Rotate or Translate and wraps the result in a new instance.
 */
using WPSMaker.Domain.JointDesign.Segment;
using WPSMaker.Util;
using WW.Cad.Model;
using WW.Cad.Model.Entities;

namespace WPSMaker.Domain.JointDesign.Dimension
{
    class ArcRadiusDimension : IDimension
    {
        public ArcRadiusDimension(Arc arc)
        {
            Arc = arc;
        }

        public Arc Arc { get; private set; }

        public double Value
        {
            get { return Arc.Radius; }
        }

        public DxfDimension ConvertToDxf(DxfModel model)
        {
            return new DxfDimension.Radial(model.DefaultDimensionStyle)
            {
                Center = Arc.Center.ToDxfPoint3D(),
                ArcLineIntersectionPoint = Arc.CalculatePoint((Arc.BeginningAngle + Arc.EndAngle)/2).ToDxfPoint3D()
            };
        }

        public IDimension Mirror(double a, double b, double c)
        {
            return new ArcRadiusDimension(Arc.Mirror(a, b, c));
        }

        public IDimension Rotate(double angle)
        {
            return new ArcRadiusDimension(Arc.Rotate(angle));
        }

        public IDimension Translate(System.Drawing.PointF delta)
        {
            return new ArcRadiusDimension(Arc.Translate(delta));
        }
    }
}
