/*
 * Shows the update check window, bound to a new CheckForUpdatesDialogVM for each window.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class CheckForUpdatesDialog : Window
    {
        public CheckForUpdatesDialog()
        {
            InitializeComponent();
            DataContext = new ViewModel.CheckForUpdatesDialogVM();
        }
    }
}
