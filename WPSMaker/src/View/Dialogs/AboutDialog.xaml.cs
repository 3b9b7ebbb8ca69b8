/*
 * Shows the about window, bound to a new AboutDialogVM created for each window.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class AboutDialog : Window
    {
        public AboutDialog()
        {
            InitializeComponent();
            DataContext = new ViewModel.AboutDialogVM();
        }
    }
}
