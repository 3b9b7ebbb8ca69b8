/*
 * Shared constants for dimension placement and styling. ButtWeldDesign offsets its DeltaY
 * dimension by alignedDimensionDistance; CornerWeldDesign uses angularDimensionExtensionLineGap.
 */
namespace WPSMaker.Domain.JointDesign.Dimension
{
    public class DimensionFormat
    {
        public const double alignedDimensionDistance = 4;
        public const double angularDimensionDistance = 5;
        public const double angularDimensionExtensionLineGap = 2d;
        public const short extensionLineWeight = 10;
        public const double faceDimensionDistance = 8;
        public const short lineWeight = 10;
        public const double textHeight = 1.5;
    }
}
