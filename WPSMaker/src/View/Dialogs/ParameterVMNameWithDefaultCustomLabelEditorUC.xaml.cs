/*
 * Code-behind for a user control that edits a ParameterVM; the view model passed to the
 * constructor is stored in a dependency property so the control's XAML can bind to it.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Interaction logic for ParameterVMNameWithDefaultCustomLabelEditorUC.xaml
    /// </summary>
    public partial class ParameterVMNameWithDefaultCustomLabelEditorUC : UserControl
    {
        /// <summary>
        /// Registered without metadata, so the property defaults to null and no change callback
        /// runs when it is set.
        /// </summary>
        public static readonly DependencyProperty ParameterVMProperty =
            DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMNameWithDefaultCustomLabelEditorUC));

        public ParameterVMNameWithDefaultCustomLabelEditorUC(ParameterVM parameterVM)
        {
            InitializeComponent();

            // Assigned after InitializeComponent, so the XAML's elements already exist when the
            // property takes its value.
            ParameterVM = parameterVM;
        }

        // --------------------------------------------------
        // Public properties
        // --------------------------------------------------
        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }
    }
}
