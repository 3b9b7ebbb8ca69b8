/*
 * A window that hosts a joint design editor for a DXF file. It creates the editor only once the
 * window has loaded, saves the drawing on close if there are unsaved changes, and disposes the
 * editor with the dialog.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace WPSMaker.View.Dialogs.JointDesign.CadEditor
{
    /// <summary>
    /// Interaction logic for JointDesignEditorDialog.xaml
    /// </summary>
    public partial class JointDesignEditorDialog : Window, IDisposable
    {
        private readonly string dxfPath;
        private JointDesignEditor jointDesignEditor;
        private readonly bool zoomManual;

        public JointDesignEditorDialog(string dxfPath, bool zoomManual)
        {
            InitializeComponent();
            this.dxfPath = dxfPath;
            this.zoomManual = zoomManual;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The editor exists only from this point on; Window_Closing and Dispose both use it.
            jointDesignEditor = new JointDesignEditor(dxfPath, zoomManual);
            Frame.Children.Add(jointDesignEditor);
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Saving happens without asking whenever the editor reports a dirty state.
            if (jointDesignEditor.GetDirtyState())
            {
                jointDesignEditor.SaveDxf();
            }
        }

        public void Dispose()
        {
            jointDesignEditor.Dispose();
        }
    }
}
