/*
 * Window code-behind that sets a FillerMetalDialogVM, built from the parameter, welding process
 * and settings, as its DataContext, and runs the view model's TerminateCmd when the window closes.
 */
using System;
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class FillerMetalDialog : Window
    {
        public FillerMetalDialog(ViewModel.ParameterVM metalParameterVM, ViewModel.WeldingProcessVM weldingProcessVM, Domain.FillerMetalDialogSettings fillerMetalDialogSettings)
        {
            InitializeComponent();
            DataContext = new ViewModel.FillerMetalDialogVM(metalParameterVM, weldingProcessVM, fillerMetalDialogSettings); 
        }
                            
        private void Window_Closed(object sender, EventArgs e)
        {
            ((ViewModel.FillerMetalDialogVM)DataContext).TerminateCmd.Execute(null);
        }
    }
}
