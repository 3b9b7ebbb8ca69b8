/*
 * Edits proxy settings bound to the view model passed in. The password is copied into the
 * PasswordBox once, in the constructor, and copied back into the view model on every
 * PasswordChanged event; that is why the view model is also kept in a field.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class ProxySettingsDialog : Window
    {
        private ViewModel.ProxySettingsDialogVM proxySettingsDialogVM;

        public ProxySettingsDialog(ViewModel.ProxySettingsDialogVM proxySettingsDialogVM)
        {
            InitializeComponent();
            this.proxySettingsDialogVM = proxySettingsDialogVM;
            DataContext = proxySettingsDialogVM;
            // A PasswordBox can't be bound, so the password is handed over by hand.
            PasswordBox.Password = proxySettingsDialogVM.Password;
        }

        private void PasswordBox_PasswordChanged(object sender, RoutedEventArgs e)
        {
            proxySettingsDialogVM.Password = PasswordBox.Password;
        }
    }
}
