using System.Windows;

namespace WPSCommon.View.Dialogs
{
    /// <summary>
    /// Class for owning a DLG_UpdateCleanupNotification
    /// </summary>
    public static class UpdateCleanupNotificationDialog
    {

        /// <summary>
        /// Shows a DLG_UpdateCleanupNotification
        /// </summary>
        /// <param name="owner">The owner of the dialog</param>
        /// <returns>true iff the user wants to delete old files</returns>
        public static bool ShowDialog ( Window owner )
        {
            var dialog = new UniformMessageDialog ( "dlg.cleanup.UpdateDescription", "dlg.cleanup.UpdateCleanup", null, true, "dlg.cleanup.CleanButton" )
            {
                Owner = owner
            };

            dialog.ShowDialog ();

            return dialog.Result == 0;
        }
    }
}
