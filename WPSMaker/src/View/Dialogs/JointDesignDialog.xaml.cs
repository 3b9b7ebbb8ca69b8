using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Joint design dialog: the design type, its fields and its parts' fields, and the preview of
    /// the joint drawing with import, export, CAD editing, rotation and scale.
    /// </summary>
    public partial class JointDesignDialog : Window
    {
        public JointDesignDialog(JointDesignDialogVM jointDesignDialogVM)
        {
            InitializeComponent();
            DataContext = jointDesignDialogVM;
            if (jointDesignDialogVM.JointDrawingVM.DesignVM != null)
            {
                jointDesignDialogVM.JointDrawingVM.DesignVM.InitSelectDesignButtonIsChecked(this);
            }
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // The fields update on losing focus, which closing the window does not bring about.
            var textBox = Keyboard.FocusedElement as TextBox;
            if (textBox != null && textBox.GetBindingExpression(TextBox.TextProperty) != null)
            {
                textBox.GetBindingExpression(TextBox.TextProperty).UpdateSource();
            }
        }
    }
}
