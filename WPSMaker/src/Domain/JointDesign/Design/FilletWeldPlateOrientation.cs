/*
 * Plate placement options: left, centered or right, used for fillet welds.
 */
namespace WPSMaker.Domain.JointDesign.Design
{
    public enum FilletWeldPlateOrientation
    {
        Left,
        Centered,
        Right
    }
}
