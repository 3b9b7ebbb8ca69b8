/*
 * Code-behind for a WPF view whose two buttons resize the bound component view model by changing
 * its Width with the shared ComponentBaseVM.SIZE_SCALEFACTOR.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.Dialogs.JointDesign
{
    /// <summary>
    /// Interaction logic for ButtWeldIComponentVMView.xaml
    /// </summary>
    public partial class ButtWeldIComponentVMView : UserControl
    {
        public ButtWeldIComponentVMView()
        {
            InitializeComponent();
        }

        private void ScaleFactorMinus_ButtonClick(object sender, RoutedEventArgs e)
        {
            // The cast requires the DataContext to be an IComponentVM, and any other type throws
            // InvalidCastException.
            var dataContext = (IComponentVM) DataContext;
            dataContext.Width /= ComponentBaseVM.SIZE_SCALEFACTOR;
        }

        private void ScaleFactorPlus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var dataContext = (IComponentVM)DataContext;
            // Multiplying is the inverse of the division in the Minus handler.
            dataContext.Width *= ComponentBaseVM.SIZE_SCALEFACTOR;
        }
    }
}
