using System.Windows;
using System.Windows.Data;

namespace WPSMaker.View.Dialogs
{
    public partial class DefaultSettingsDialog : Window
    {
        public DefaultSettingsDialog(ViewModel.WpsMakerSettingsVM wpsMakerSettingsVM)
        {
            InitializeComponent();
            ViewModel.DefaultSettingsDialogVM defaultSettingsDialogVM = new ViewModel.DefaultSettingsDialogVM(wpsMakerSettingsVM);
            DataContext = defaultSettingsDialogVM;
            // The label of each row is the parameter's default label, which the user may set: the
            // details table lists an MSG pulse parameter only when it has a label.
            foreach (ViewModel.ParameterVM parameterVM in defaultSettingsDialogVM.MSGPulseParameters)
            {
                ParameterVMSettableLabelWithDefaultValueEditor editor = new ParameterVMSettableLabelWithDefaultValueEditor(parameterVM, parameterVM.DefaultCustomLabel);
                editor.SetBinding(ParameterVMSettableLabelWithDefaultValueEditor.LabelProperty, new Binding("DefaultCustomLabel") { Source = parameterVM, Mode = BindingMode.TwoWay });
                MSGPulseParametersStackPanel.Children.Add(editor);
            }
        }
    }
}
