/*
 * The three answers of a dialog about unsaved changes.
 */
namespace WPSCommon.View.Dialogs
{
    public enum UnsavedChangesDialogResult
    {
        Save,
        NotSave,
        Cancel
    }
}
