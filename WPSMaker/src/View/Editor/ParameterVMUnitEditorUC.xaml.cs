/*
 * Edits a parameter's unit by adding either a ComboBox or a TextBox from the control's resources
 * to Root, depending on which unit view ParameterVM marks as visible. GetFocus then focuses the
 * control that was added.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
    public partial class ParameterVMUnitEditorUC : EditorBaseUC
    {
        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }

        public static readonly DependencyProperty ParameterVMProperty =
            DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMUnitEditorUC));

        public ParameterVMUnitEditorUC(FrameworkElement parent, ParameterVM parameterVM)
            : base(parent)
        {
            InitializeComponent();

            ParameterVM = parameterVM;

            // The combo box wins when both are visible. If neither is visible, nothing is added,
            // Root keeps fewer than two children, and GetFocus does nothing.
            if (ParameterVM.ComboBoxUnitVisiblility == Visibility.Visible)
            {
                Root.Children.Add((ComboBox)Resources["CoBValue"]);
            }
            else if (ParameterVM.LabelUnitVisibility == Visibility.Visible)
            {
                Root.Children.Add((TextBox)Resources["TxBValue"]);
            }
        }

        protected override void GetFocus()
        {
            if (Root.Children.Count == 2)
            {
                Root.Children[1].Focus();
                // For the ComboBox this cast yields null, so it only receives focus and no caret
                // is moved.
                TextBox txb = Root.Children[1] as TextBox;
                if (txb != null)
                {
                    txb.CaretIndex = txb.Text.Length;
                }
            }
        }
    }
}
