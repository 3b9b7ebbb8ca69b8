/*
 * Stores the parent element and ParameterVM at construction and returns a new
 * ParameterVMValueEditorUC built from them each time GetEditor is called.
 */
using System.Windows;
using WPSMaker.ViewModel;


namespace WPSMaker.View.Editor
{
    public class ParameterVMValueEditorUCProvider : EditorBaseUCProvider
    {
        private ParameterVM parameterVM;

        private FrameworkElement parent;

        public ParameterVMValueEditorUCProvider(FrameworkElement parent, ParameterVM parameterVM)
        {
            this.parent = parent;
            this.parameterVM = parameterVM;
        }

        public override EditorBaseUC GetEditor()
        {
            return new ParameterVMValueEditorUC(parent, parameterVM);
        }
    }
}
