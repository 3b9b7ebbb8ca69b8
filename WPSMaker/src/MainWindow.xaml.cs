using System.ComponentModel;
using System.Windows;

namespace WPSMaker
{
    /// <summary>
    /// The pages of the document with the overlay canvas of the in-place editors above them.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            var mainWindowVM = new MainWindowVM(PagesStackPanel, OverlayCanvas, this);
            DataContext = mainWindowVM;
            // The pages are laid out from their measured height, so the first document is built
            // once the window is shown.
            Loaded += (sender, e) => mainWindowVM.NewCmd.Execute(null);
        }

        /// <summary>
        /// Unsaved changes are offered for saving; cancelling keeps the window open.
        /// </summary>
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            ((MainWindowVM)DataContext).CloseCmd.Execute(e);
        }
    }
}
