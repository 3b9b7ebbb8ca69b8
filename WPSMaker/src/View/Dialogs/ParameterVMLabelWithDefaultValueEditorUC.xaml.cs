/*
 * Shows one parameter view model with a single default-value editor, chosen from the control's
 * resources by the parameter's metadata type. The ParameterVM dependency property is what the XAML
 * binds to.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using WPSMaker.ViewModel;
namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Interaction logic for ParameterVMLabelWithDefaultValueEditorUC.xaml
    /// </summary>
    public partial class ParameterVMLabelWithDefaultValueEditorUC : UserControl
    {
        public ParameterVMLabelWithDefaultValueEditorUC(ParameterVM parameterVM)
        {
            
            InitializeComponent();
            // Set before the type checks, which read the parameter back through this property.
            this.ParameterVM = parameterVM;
            // Numeric and string types use the text box when it is Visible, and otherwise the
            // combo box. If neither is Visible, or the type is none of the five handled names, no
            // editor is added.
            if (ParameterVM.Parameter.Metadata.Type == "Double" || ParameterVM.Parameter.Metadata.Type == "Integer" || ParameterVM.Parameter.Metadata.Type == "String")
            {
                if (ParameterVM.TextBoxValueVisibility == System.Windows.Visibility.Visible)
                {
                    this.EditorRoot.Children.Add((TextBox)this.Resources["TxBDefaultValue"]);
                }
                else if (ParameterVM.ComboBoxValueVisibility == System.Windows.Visibility.Visible)
                {
                    this.EditorRoot.Children.Add((ComboBox)this.Resources["CoBDefaultValue"]);
                }
            }
            else if (ParameterVM.Parameter.Metadata.Type == "Date")
            {
                this.EditorRoot.Children.Add((DatePicker)this.Resources["DatePickerDefaultValue"]);
            }
            else if (ParameterVM.Parameter.Metadata.Type == "Boolean")
            {
                this.EditorRoot.Children.Add((CheckBox)this.Resources["CheckBoxDefaultValue"]);

            }
        }

        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }


        /// <summary>
        /// Registered without metadata, so it reads null until the constructor sets it.
        /// </summary>
        public static readonly DependencyProperty ParameterVMProperty = DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMLabelWithDefaultValueEditorUC));
    }
}
