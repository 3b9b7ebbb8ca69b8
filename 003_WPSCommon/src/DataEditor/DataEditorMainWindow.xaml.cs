using WPSCommon.DataEditor.ViewModel;
using System.ComponentModel;
using System.Windows;

namespace WPSCommon.DataEditor
{
    /// <summary>
    /// Interaction logic for DataEditorMainWindow.xaml
    /// </summary>
    public partial class DataEditorMainWindow : Window
    {
        /// <summary>
        /// Opens a file picker as soon as the window is built; if nothing is chosen, ListVM stays
        /// null and the window shows no table.
        /// </summary>
        public DataEditorMainWindow()
        {
            InitializeComponent();
            DataContext = new DataVM(this);
            ((DataVM)DataContext).OpenCmd.Execute(null);
        }

        /// <summary>
        /// Loads the given path directly, skipping the file picker.
        /// </summary>
        public DataEditorMainWindow(string path)
        {
            InitializeComponent();
            DataContext = new DataVM(this);
            ((DataVM)DataContext).LoadCmd.Execute(path);
        }

        /// <summary>
        /// Setting e.Cancel inside the closing command keeps the window open.
        /// </summary>
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            ((DataVM)DataContext).ClosingCmd.Execute(e);
        }
    }
}
