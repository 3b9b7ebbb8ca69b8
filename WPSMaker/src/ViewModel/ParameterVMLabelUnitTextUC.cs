using System.Windows;
using System.Windows.Data;
using WPSMaker.View;
using WPSMaker.View.Editor;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Presents the label of a parameter followed by its unit; a parameter with a custom label
    /// gets the label editor.
    /// </summary>
    public class ParameterVMLabelUnitTextUC : SimpleTextUC
    {
        public ParameterVMLabelUnitTextUC(ParameterVM parameterVM, bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Left)
            : base(isPrinting, useDarkFieldHighlightColor, textAlignment)
        {
            // The text is LabelWithUnit, built from its parts so that it follows their changes.
            MultiBinding textBinding = new MultiBinding() { StringFormat = "{0} {1}" };
            textBinding.Bindings.Add(new Binding("Label") { Source = parameterVM });
            textBinding.Bindings.Add(new Binding("UnitValue") { Source = parameterVM });
            this.SetBinding(SimpleTextUC.TextProperty, textBinding);

            if (parameterVM.LabelIsEditable)
            {
                this.EditorProvider = new ParameterVMCustomLabelEditorUCProvider(this, parameterVM);
            }
        }
    }
}
