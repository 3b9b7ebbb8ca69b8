/*
 * User control with no code-behind logic beyond loading its XAML layout.
 */
using System.Windows.Controls;
using WPSMaker.Util;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Dialogs
{
    public partial class WeldingPositionUC : UserControl
    {
        public WeldingPositionUC()
        {
            InitializeComponent();
        }
    }
}
