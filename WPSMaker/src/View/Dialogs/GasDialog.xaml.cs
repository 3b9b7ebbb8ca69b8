/*
 * Window code-behind for editing a gas parameter, where the parameter's NativeName decides both
 * how the GasDialogVM is built and which localized title the window shows. Purging gas needs no
 * process, so its view model gets -1 and a true flag, while shielding and plasma gas get the
 * welding process number. Closing the window runs the view model's TerminateCmd.
 */
using System;
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class GasDialog : Window
    {
        public GasDialog(ViewModel.ParameterVM gasParameterVM, ViewModel.WeldingProcessVM weldingProcessVM, Domain.GasDialogSettings gasDialogSettings, string initialValue = null)
        {            
            InitializeComponent();
            if (gasParameterVM.NativeName == "PurgingGas")
            {
                // Process is not required for purging gas
                DataContext = new ViewModel.GasDialogVM(gasParameterVM, gasDialogSettings, -1, true);
                Title = WPSCommon.Util.Localization.UILocalizer.Instance.LocalizeWithUIPrefix("dlg.gas.PurgingGas.windowtitle");
            }
            else
            {
                // weldingProcessVM is read only on this branch, so it may be null for purging gas
                // but not here, and its Number must parse as an integer or Int32.Parse throws.
                DataContext = new ViewModel.GasDialogVM(gasParameterVM, gasDialogSettings, Int32.Parse(weldingProcessVM.Number), false);  
                if (gasParameterVM.NativeName == "ShieldingGas")
                {
                    Title = WPSCommon.Util.Localization.UILocalizer.Instance.LocalizeWithUIPrefix("dlg.gas.ShieldingGas.windowtitle");
                }
                else if (gasParameterVM.NativeName == "PlasmaGas")
                {
                    Title = WPSCommon.Util.Localization.UILocalizer.Instance.LocalizeWithUIPrefix("dlg.gas.PlasmaGas.windowtitle");
                }
                else
                {
                    // The view model has already been assigned as DataContext when this is thrown,
                    // so an unknown NativeName fails only after the view model is built.
                    throw new ArgumentException(string.Format("Unknown gas type: {0}", gasParameterVM.NativeName));
                }
            }
        }
                            
        private void Window_Closed(object sender, EventArgs e)
        {
            ((ViewModel.GasDialogVM)DataContext).TerminateCmd.Execute(null);
        }
    }
}
