/*
 * Shows the licence data window, bound to a new LicenceDataDialogVM for each window.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class LicenceDataDialog : Window
    {
        public LicenceDataDialog()
        {
            InitializeComponent();
            DataContext = new ViewModel.LicenceDataDialogVM();
        }
    }
}
