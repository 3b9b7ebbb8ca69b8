/*
 * The kinds of weld joint a design can describe.
 */
namespace WPSMaker.Domain.JointDesign.Design
{
    public enum DesignType
    {
        ButtWeld,
        FilletWeld,
        CornerWeld,
        OverlapWeld,
        PipeJoint,
        FlangedWeld
    }
}
