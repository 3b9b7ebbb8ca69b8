/*
 * Edits one parameter's welding positions through a new WeldingPositionsEditorVM built around it.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class WeldingPositionsEditor : Window
    {
        public WeldingPositionsEditor(ViewModel.ParameterVM parameterVM)
        {
            InitializeComponent();
            DataContext = new ViewModel.WeldingPositionsEditorVM(parameterVM);
        }
    }
}
