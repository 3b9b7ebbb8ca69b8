/*
 * A SimpleTextUC whose text is bound two-way to a ParameterVM's Value, so typed edits flow back
 * through that setter with its dirty marking and notifications. An editor provider is attached
 * only when the parameter is not read-only.
 */
using WPSMaker.View.Controller;
using System.Windows;
using System.Windows.Data;
using WPSMaker.View.Editor;

namespace WPSMaker.View.ViewModel
{
    public class ParameterVMValueTextUC : SimpleTextUC
    {
        public ParameterVMValueTextUC(WpsDocumentBuilder wpsDocumentBuilder, ParameterVM parameterVM, TextAlignment textAlignment = TextAlignment.Center) : base(wpsDocumentBuilder, textAlignment)
        {
            Binding binding = new Binding()
            {
                Path = new PropertyPath("Value"),
                Mode = BindingMode.TwoWay,
                Source = parameterVM
            };

            this.SetBinding(SimpleTextUC.TextProperty, binding);

            if (!parameterVM.ReadOnly)
            {
                EditorProvider = new ParameterVMValueEditorUCProvider(this, parameterVM);
            }
        }
    }
}
