using System.Windows;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Weld buildup dialog: the weld buildup drawing with its segments, which the mouse adds,
    /// removes or moves in the chosen mode.
    /// </summary>
    public partial class WeldBuildupDialog : Window
    {
        public WeldBuildupDialog(WeldBuildupDialogVM weldBuildupDialogVM)
        {
            InitializeComponent();
            DataContext = weldBuildupDialogVM;
        }
    }
}
