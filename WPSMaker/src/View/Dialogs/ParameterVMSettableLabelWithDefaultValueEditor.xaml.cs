/*
 * Shows a caller-supplied label beside one default-value editor for a parameter view model. The
 * label and parameter are held in dependency properties so the XAML can bind to them. The
 * constructor stores both, then adds at most one editor from the control's resources, chosen by
 * the parameter's metadata type.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using WPSMaker.ViewModel;
using WPSMaker.Logic;

namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Interaction logic for ParameterVMSettableLabelWithDefaultValueEditor.xaml
    /// </summary>
    public partial class ParameterVMSettableLabelWithDefaultValueEditor : UserControl
    {
        /// <summary>
        /// parameterVM must not be null, because the type checks dereference its Parameter and its
        /// Metadata.
        /// </summary>
        public ParameterVMSettableLabelWithDefaultValueEditor(ParameterVM parameterVM, string label)
        {
            
            InitializeComponent();
            this.Label = label;
            this.ParameterVM = parameterVM;
            // Double, Integer and String pick the text box first, and the combo box only if the
            // text box is not Visible. Date and Boolean get a date picker or a check box. Any
            // other type gets no editor.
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

        //Properties

        public String Label
        {
            // Backed by LabelProperty so the XAML can bind to the text passed to the constructor.
            get { return (String)GetValue(LabelProperty); }
            set { SetValue(LabelProperty, value); }
        }

        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }


        //DependencyProperties

        public static readonly DependencyProperty LabelProperty = DependencyProperty.Register("Label", typeof(String), typeof(ParameterVMSettableLabelWithDefaultValueEditor));
        /// <summary>
        /// Like LabelProperty, registered without metadata, so both read null until the constructor
        /// assigns them.
        /// </summary>
        public static readonly DependencyProperty ParameterVMProperty = DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ParameterVMSettableLabelWithDefaultValueEditor));
    }
}
