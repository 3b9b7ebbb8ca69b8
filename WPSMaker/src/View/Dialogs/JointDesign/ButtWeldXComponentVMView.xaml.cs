/*
 * Code-behind for a WPF view whose two buttons resize the bound XComponentVM by dividing or
 * multiplying its HorizontalLineLength by ComponentBaseVM.SIZE_SCALEFACTOR.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.Dialogs.JointDesign
{
    /// <summary>
    /// Interaction logic for ButtWeldXComponentVMView.xaml
    /// </summary>
    public partial class ButtWeldXComponentVMView : UserControl
    {
        public ButtWeldXComponentVMView()
        {
            InitializeComponent();
        }

        private void ScaleFactorMinus_ButtonClick(object sender, RoutedEventArgs e)
        {
            // The DataContext must be an XComponentVM, and any other type makes this cast throw
            // InvalidCastException.
            var dataContext = (XComponentVM)DataContext;
            dataContext.HorizontalLineLength /= ComponentBaseVM.SIZE_SCALEFACTOR;
        }

        private void ScaleFactorPlus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var dataContext = (XComponentVM)DataContext;
            // Uses the same factor as the Minus handler, so the two buttons are inverse steps.
            dataContext.HorizontalLineLength *= ComponentBaseVM.SIZE_SCALEFACTOR;
        }
    }
}
