/*
 * Edits a parameter's label in a TextBox that is taken from the control's resources and appended
 * to Root, with ParameterVM exposed as a dependency property. The label read at construction is
 * kept in OldValue so that RestoreOldValues can put it back. Focusing and restoring act only when
 * Root holds exactly two children, and both treat the second child as the box.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
    /// <summary>
    /// Interaction logic for ParameterVMCustomLabelEditorUC.xaml
    /// </summary>
    public partial class ParameterVMCustomLabelEditorUC : EditorBaseUC
    {
        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }

        public static readonly DependencyProperty ParameterVMProperty =
            DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMCustomLabelEditorUC));

        /// <summary>
        /// The label as it stood when the editor was built; RestoreOldValues writes it back.
        /// </summary>
        public string OldValue;

        public ParameterVMCustomLabelEditorUC(FrameworkElement parent, ParameterVM parameterVM)
            : base(parent)
        {
            InitializeComponent();

            ParameterVM = parameterVM;

            Root.Children.Add((TextBox)Resources["TxBLabel"]);
            OldValue = ParameterVM.Label;
        }

        protected override void GetFocus()
        {
            if (Root.Children.Count == 2)
            {
                Root.Children[1].Focus();
                TextBox txb = Root.Children[1] as TextBox;
                if (txb != null)
                {
                    // Putting the caret after the last character lets typing continue the existing
                    // label.
                    txb.CaretIndex = txb.Text.Length;
                }
            }
        }

        protected override void RestoreOldValues()
        {
            if (Root.Children.Count == 2 && Root.Children[1] is TextBox)
            {
                ((TextBox)Root.Children[1]).Text = OldValue;
            }
        }
    }
}
