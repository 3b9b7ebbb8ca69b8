/*
 * Shows a modal error dialog built from a message and an optional exception. The call picks one of
 * four message layouts, depending on whether the text goes through UILocalizer and whether an
 * exception is given. It then blocks until the user presses the single OK button. The dialog is
 * owned by the first window of the running WPF application, or by none when no window is open.
 */
using System;
using System.Windows;
using System.Windows.Media.Imaging;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;

namespace WPSCommon.Util
{
    public static class ErrorHandling
    {
        /// <summary>
        /// Displays a detailed, but friendly formed error message dialog-box.
        /// </summary>
        /// <param name="errorMessage">The message of the error</param>
        /// <param name="e">The thrown exception, may be null</param>
        /// <param name="localizing">Wheter the error message should be localized or not</param>
        public static void DisplayErrorMessage ( string errorMessage, Exception e = null, bool localizing = false )
        {
            //try to get the main window, otherwise it will pick one at random
            var mainWindow = Application.Current.Windows.Count > 0 ? Application.Current.Windows [ 0 ] : null;

            // With localizing set, errorMessage is treated as a lookup key, and the title and the
            // detail label are looked up by key as well.
            if ( localizing )
            {
                if ( e != null )
                {
                    // The exception's Message is appended after a blank line and the detail label,
                    // giving "<message>\n\n<label>\n<exception text>".
                    new UniformMessageDialog (
                        UILocalizer.Instance.Localize (errorMessage) + "\n\n" +
                        UILocalizer.Instance.Localize ( "ui.DetailedErrorMessage" ) + "\n" +
                        e.Message,
                        UILocalizer.Instance.Localize("ui.SorryThereWasAnError"),
                        new BitmapImage ( new Uri ( "pack://application:,,,/WPSMaker;component/Resources/Icons/Error.png" ) ),
                        false,
                        "OK" )
                    {
                        // Setting Owner keeps the dialog over that window; a null owner leaves the
                        // dialog unowned.
                        Owner = mainWindow
                    }.ShowDialog ();
                }
                else
                {
                    // The dialog's own localization flag is false in every branch, because the
                    // text has already been localized here or is meant to show as is.
                    new UniformMessageDialog (
                        UILocalizer.Instance.Localize ( errorMessage ),
                        UILocalizer.Instance.Localize ( "ui.SorryThereWasAnError" ),
                        new BitmapImage ( new Uri ( "pack://application:,,,/WPSMaker;component/Resources/Icons/Error.png" ) ),
                        false,
                        "OK" )
                    {
                        Owner = mainWindow
                    }.ShowDialog ();
                }
            }
            else
            {
                // Without localizing, the message is shown verbatim and the title and detail label
                // are fixed English text.
                if ( e != null )
                {
                    new UniformMessageDialog (
                        errorMessage + "\n\nDetailed error message:\n" + e.Message,
                        "Sorry, there was an error",
                        new BitmapImage ( new Uri ( "pack://application:,,,/WPSMaker;component/Resources/Icons/Error.png" ) ),
                        false,
                        "OK" )
                    {
                        Owner = mainWindow
                    }.ShowDialog ();
                }
                else
                {
                    new UniformMessageDialog (
                        errorMessage,
                        "Sorry, there was an error",
                        new BitmapImage ( new Uri ( "pack://application:,,,/WPSMaker;component/Resources/Icons/Error.png" ) ),
                        false,
                        "OK" )
                    {
                        Owner = mainWindow
                    }.ShowDialog ();
                }
            }
        }
    }
}
