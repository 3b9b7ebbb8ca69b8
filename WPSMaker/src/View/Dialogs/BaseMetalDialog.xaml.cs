/*
 * Window code-behind that builds a BaseMetalDialogVM from the parameter and settings as its
 * DataContext, and runs that view model's TerminateCmd once the window has closed.
 */
using System;
using System.Windows;

namespace WPSMaker.View.Dialogs
{    
    public partial class BaseMetalDialog : Window
    {
        public BaseMetalDialog(ViewModel.ParameterVM parameterVM, Domain.BaseMetalDialogSettings baseMetalDialogSettings)
        {
            InitializeComponent();
            DataContext = new ViewModel.BaseMetalDialogVM(parameterVM, baseMetalDialogSettings);
        }
                            
        private void Window_Closed(object sender, EventArgs e)
        {
            ((ViewModel.BaseMetalDialogVM)DataContext).TerminateCmd.Execute(null);
        }
    }
}
