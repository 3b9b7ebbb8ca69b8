/*
 * Code-behind for the flanged joint view, whose two buttons scale the LeftExtensionLineLength of
 * both plate components of the bound FlangedWeldJointDesignVM by ComponentBaseVM.SIZE_SCALEFACTOR.
 */
using System.Windows;
using System.Windows.Controls;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.Dialogs.JointDesign
{
    /// <summary>
    /// Interaction logic for FlangedWeldJointDesignVMView.xaml
    /// </summary>
    public partial class FlangedWeldJointDesignVMView : UserControl
    {
        public FlangedWeldJointDesignVMView()
        {
            InitializeComponent();
        }

        private void ScaleFactorMinus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var dataContext = (FlangedWeldJointDesignVM) DataContext;
            // Both components must be FlangedPlateComponentVM instances, or these casts throw
            // before either length changes.
            var component1VM = (FlangedPlateComponentVM) dataContext.Component1VM;
            var component2VM = (FlangedPlateComponentVM) dataContext.Component2VM;
            // Both plates get the same step, so their extension lengths keep the same ratio to
            // each other.
            component1VM.LeftExtensionLineLength /= ComponentBaseVM.SIZE_SCALEFACTOR;
            component2VM.LeftExtensionLineLength /= ComponentBaseVM.SIZE_SCALEFACTOR;
        }

        private void ScaleFactorPlus_ButtonClick(object sender, RoutedEventArgs e)
        {
            var dataContext = (FlangedWeldJointDesignVM)DataContext;
            var component1VM = (FlangedPlateComponentVM)dataContext.Component1VM;
            var component2VM = (FlangedPlateComponentVM)dataContext.Component2VM;
            // Multiplying with the same factor is the inverse of the Minus handler and is applied
            // to both plates.
            component1VM.LeftExtensionLineLength *= ComponentBaseVM.SIZE_SCALEFACTOR;
            component2VM.LeftExtensionLineLength *= ComponentBaseVM.SIZE_SCALEFACTOR;
        }
    }
}
