#region References

using System.Windows;
using System.Windows.Data;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.View;
using WPSMaker.View.Editor;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// A usercontrol that presents a parameter with a parameter name and a data presentation 
    /// value. The parameter name is not user customizable, but the value can be.
    /// </summary>
    public class ParameterVMValueTextUC : SimpleTextUC
    {
        #region Constructors

        /// <summary>
        /// Creates a new instance of <code>ParameterVMValueTextUC</code>.
        /// </summary>
        /// <param name="parameterVM">The parameter to present</param>
        /// <param name="isPrinting">Editable if and only if not printing</param>
        /// <param name="useDarkFieldHighlightColor">Whether the dark field highlight color is used</param>
        public ParameterVMValueTextUC(ParameterVM parameterVM, bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Center)
            : base(isPrinting, useDarkFieldHighlightColor, textAlignment)
        {
            // Two-way binding, so text edits go through the Value setter, which marks the document
            // dirty and raises ValueChanged.
            Binding textBinding = new Binding()
            {
                Path = new PropertyPath("Value"),
                Mode = BindingMode.TwoWay,
                Source = parameterVM
            };

            this.SetBinding(SimpleTextUC.TextProperty, textBinding);

            // Read-only parameters get no editor provider, so they are shown but cannot be edited.
            if(parameterVM.ReadOnly == false)
            {
                this.EditorProvider = new ParameterVMValueEditorUCProvider(this, parameterVM);
            }
        }

        #endregion
    }
}
