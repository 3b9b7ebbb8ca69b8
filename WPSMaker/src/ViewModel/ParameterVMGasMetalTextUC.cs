using System.Windows;
using WPSMaker.Domain;
using WPSMaker.View;
using WPSMaker.View.Editor;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Class to provide a control for the protective / flush / trailing gas parameters.
    /// Additionally, a cleanup of the trailing gas composition parameter will take place,
    /// if the trailing gas is set to "empty".
    /// </summary>
    public class ParameterVMGasMetalTextUC : SimpleTextUC
    {
        public ParameterVMGasMetalTextUC(ParameterVM parameterVM, WeldingProcessVM weldingProcessVM, Domain.DocumentSettings documentSettings, bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Center)
            : base(isPrinting, useDarkFieldHighlightColor, textAlignment)
        {
            // Create a dynamic binding
            this.SetBinding(SimpleTextUC.TextProperty, new System.Windows.Data.Binding()
            {
                Path = new PropertyPath("Value"),
                Mode = System.Windows.Data.BindingMode.TwoWay,
                Source = parameterVM
            });

            // If the parameterVM is not read-only, we need to create an editor UC,
            // because we want to update the "Composition" (trailing gas composition) parameter automatically.
            if (!parameterVM.ReadOnly)
            {
                this.EditorProvider = new ParameterVMMetalGasEditorUCProvider(this, parameterVM, weldingProcessVM, documentSettings);
            }
        }
    }
}
