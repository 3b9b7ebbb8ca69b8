/*
 * Asks whether to save a file before it is closed. It wraps a localized UniformMessageDialog with
 * three buttons and turns the button index into an UnsavedChangesDialogResult. Owner should be set
 * before ShowDialog, and Result is valid after ShowDialog returns.
 */
using System.IO;
using System.Windows;

namespace WPSCommon.View.Dialogs
{
    public class UnsavedChangesDialog
    {
        private UniformMessageDialog dialog;

        public UnsavedChangesDialog ( string filename )
        {
            // Cancel is the default, so reading Result without showing the dialog means cancel.
            Result = UnsavedChangesDialogResult.Cancel;

            // Only the file name is shown; "C:\docs\a.wpsx" becomes "a.wpsx".
            var name = Path.GetFileName ( filename );

            dialog = new UniformMessageDialog ( "YouHaveUnsavedChangesFormatString", "WPSMaker", null, true, "Save", "DontSave", "Cancel" );
            // The localized message is used as a format string with the file name as {0}; this
            // runs after the dialog's constructor has localized the text.
            dialog.Text.Text = string.Format ( dialog.Text.Text, name );
        }

        public UnsavedChangesDialogResult Result { get; private set; }

        public Window Owner
        {
            get { return dialog.Owner; }
            set { dialog.Owner = value; }
        }

        public void ShowDialog ()
        {
            dialog.ShowDialog();
            // Index 0 means Save and 1 means DontSave. Index 2, or -1 when the window is closed
            // without a button, counts as Cancel.
            switch ( dialog.Result )
            {
                case 0:
                    Result = UnsavedChangesDialogResult.Save;
                    break;

                case 1:
                    Result = UnsavedChangesDialogResult.NotSave;
                    break;

                case 2:
                default:
                    Result = UnsavedChangesDialogResult.Cancel;
                    break;
            }
        }
    }
}
