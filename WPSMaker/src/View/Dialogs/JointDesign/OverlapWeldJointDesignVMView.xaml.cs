/*
 * Code-behind for the overlap joint view, whose two buttons scale the Length of both plate
 * components of the bound OverlapWeldJointDesignVM by ComponentBaseVM.SIZE_SCALEFACTOR.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.Dialogs.JointDesign
{
    /// <summary>
    /// Interaction logic for OverlapWeldJointDesignVMView.xaml
    /// </summary>
    public partial class OverlapWeldJointDesignVMView : UserControl
    {
        public OverlapWeldJointDesignVMView()
        {
            InitializeComponent();
        }

        private void ScaleFactorMinus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var jdsgVM = (OverlapWeldJointDesignVM)DataContext;
            // Both components must be PlateComponentVM instances, or these casts throw before
            // either length changes.
            var component1VM = (PlateComponentVM)jdsgVM.Component1VM;
            var component2VM = (PlateComponentVM)jdsgVM.Component2VM;
            // Both plates are scaled by the same factor, so their lengths keep their ratio.
            component1VM.Length /= ComponentBaseVM.SIZE_SCALEFACTOR;
            component2VM.Length /= ComponentBaseVM.SIZE_SCALEFACTOR;
        }

        private void ScaleFactorPlus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var jdsgVM = (OverlapWeldJointDesignVM)DataContext;
            var component1VM = (PlateComponentVM)jdsgVM.Component1VM;
            var component2VM = (PlateComponentVM)jdsgVM.Component2VM;
            // Multiplying by the same factor undoes the Minus handler's division for both plates.
            component1VM.Length *= ComponentBaseVM.SIZE_SCALEFACTOR;
            component2VM.Length *= ComponentBaseVM.SIZE_SCALEFACTOR;
        }
    }
}
