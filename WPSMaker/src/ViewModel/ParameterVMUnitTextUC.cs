using System.Windows;
using System.Windows.Data;
using WPSMaker.View;
using WPSMaker.View.Editor;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Presents the unit of a parameter; the unit editor comes with units to choose from or with
    /// a unit the user may write.
    /// </summary>
    public class ParameterVMUnitTextUC : SimpleTextUC
    {
        public ParameterVMUnitTextUC(ParameterVM parameterVM, bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Center)
            : base(isPrinting, useDarkFieldHighlightColor, textAlignment)
        {
            this.SetBinding(SimpleTextUC.TextProperty, new Binding()
            {
                Path = new PropertyPath("UnitValue"),
                Source = parameterVM
            });

            if (!parameterVM.ReadOnly && (parameterVM.ComboBoxUnitIsEditable || parameterVM.ComboBoxUnitPresents.Count > 1))
            {
                this.EditorProvider = new ParameterVMUnitEditorUCProvider(this, parameterVM);
            }
        }
    }
}
