/*
 * Edit modes for weld buildup editing: none, add, remove or modify.
 */
namespace WPSMaker.View
{
    public enum WeldBuildupUCEditMode
    {
        None,
        Add,
        Remove,
        Modify
    }
}
