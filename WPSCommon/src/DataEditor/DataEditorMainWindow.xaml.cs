using WPSCommon.DataEditor.ViewModel;
using WPSCommon.Util.Localization;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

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

        /// <summary>
        /// A column per property of the row view model, headed by the localized property name.
        /// </summary>
        private void DataGrid_AutoGeneratingColumn(object sender, DataGridAutoGeneratingColumnEventArgs e)
        {
            e.Column.Header = UILocalizer.Instance.LocalizeWithUIPrefix(e.PropertyName);
        }
    }
}
