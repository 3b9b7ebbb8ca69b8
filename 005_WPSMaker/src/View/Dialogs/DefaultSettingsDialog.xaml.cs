using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class DefaultSettingsDialog : Window
    {
        public DefaultSettingsDialog(ViewModel.WpsMakerSettingsVM wpsMakerSettingsVM)
        {
            InitializeComponent();
            DataContext = new ViewModel.DefaultSettingsDialogVM(wpsMakerSettingsVM);
        }
    }
}
