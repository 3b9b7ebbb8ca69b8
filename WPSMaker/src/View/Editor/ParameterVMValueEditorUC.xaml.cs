/*
 * Inline editor for one parameter value that adds a single input control, chosen by the
 * parameter's type, to Root. Double, Integer and String use the text box or the combo box,
 * whichever the view model marks visible. Date uses a date picker, and Position uses a button that
 * opens a modal positions editor. The value is saved in OldValue so Escape can put it back, and
 * text-box input is validated before the base class lets the editor close.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel;
using WPSMaker.View.Dialogs;

namespace WPSMaker.View.Editor
{
    /// <summary>
    /// Interaction-UserControl shown when the use wishes to open an editor window for a parameter.
    /// </summary>
    public partial class ParameterVMValueEditorUC : EditorBaseUC
    {
        public static readonly DependencyProperty ParameterVMProperty = 
            DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMValueEditorUC));

        public string OldValue;

        public ParameterVMValueEditorUC(FrameworkElement parent, ParameterVM parameterVM)
            : base(parent)
        {
            InitializeComponent();
            // Set before the type checks, which read the parameter back through this dependency
            // property.
            ParameterVM = parameterVM;

            if (ParameterVM.TypeEquals("Double") || ParameterVM.TypeEquals("Integer") || ParameterVM.TypeEquals("String")) 
            {
                // we can't reuse the same object in two different parents
                if (ParameterVM.TextBoxValueVisibility == Visibility.Visible)
                {
                    this.Root.Children.Add((TextBox) this.Resources["TxBValue"]);
                }
                else if (ParameterVM.ComboBoxValueVisibility == Visibility.Visible)
                {
                    this.Root.Children.Add((ComboBox) this.Resources["CoBValue"]);
                }              
            }
            else if (ParameterVM.TypeEquals("Date"))
            {
                this.Root.Children.Add((DatePicker) this.Resources["DatePickerValue"]);
            }
            else if (parameterVM.TypeEquals("Position"))
            {
                Button editorBtn = (Button) this.Resources["ExtEditorBtn"];
                editorBtn.Click += (s, e) => 
                {
                    WeldingPositionsEditor weldingPosEditor = new WeldingPositionsEditor(parameterVM);
                    // The positions editor is owned by the application's first window and blocks
                    // until it is closed.
                    weldingPosEditor.Owner = Application.Current.Windows[0];
                    weldingPosEditor.ShowDialog();
                };
                this.Root.Children.Add(editorBtn);
            }

            // Captured after the control is added, this is the value RestoreOldValues writes back
            // into the text box when Escape is pressed.
            this.OldValue = ParameterVM.Value;
        }

        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }

        protected override void GetFocus()
        {
            // Index 1 is where the constructor's added control lands behind Root's first child;
            // when no control was added, nothing is focused.
            if (this.Root.Children.Count == 2)
            {
                this.Root.Children[1].Focus();
                if (this.Root.Children[1] is TextBox txB)
                {
                    // Place caret at end of text box
                    txB.CaretIndex = txB.Text.Length;
                }
            }
        }

        protected override bool HasValidationErrors()
        {
            if (this.Root.Children.Count == 2 && this.Root.Children[1] is TextBox)
            {
                TextBox txB = (TextBox)this.Root.Children[1];
                // Pushing the text to the source first runs the binding's validation now, so
                // HasError reflects the current input rather than the last committed one.
                txB.GetBindingExpression(TextBox.TextProperty).UpdateSource();

                return (bool)this.Root.Children[1].GetValue(Validation.HasErrorProperty);                
            }
            else
            {
                return false;
            }
        }

        protected override void RestoreOldValues()
        {
            if (this.Root.Children.Count == 2 && this.Root.Children[1] is TextBox)
            {
                TextBox txB = (TextBox)this.Root.Children[1];
                txB.Text = this.OldValue;
            }
        }
    }
}
