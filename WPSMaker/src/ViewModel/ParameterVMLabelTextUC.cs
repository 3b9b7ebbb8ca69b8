using System.Windows;
using System.Windows.Data;
using WPSMaker.View;
using WPSMaker.View.Editor;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Presents the label of a parameter; a parameter with a custom label gets the label editor.
    /// </summary>
    public class ParameterVMLabelTextUC : SimpleTextUC
    {
        public ParameterVMLabelTextUC(ParameterVM parameterVM, bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Center)
            : base(isPrinting, useDarkFieldHighlightColor, textAlignment)
        {
            this.SetBinding(SimpleTextUC.TextProperty, new Binding()
            {
                Path = new PropertyPath("Label"),
                Source = parameterVM
            });

            if (parameterVM.LabelIsEditable)
            {
                this.EditorProvider = new ParameterVMCustomLabelEditorUCProvider(this, parameterVM);
            }
        }
    }
}
