/*
 * Hosts the AxSgCADEditor ActiveX control in a WinForms UserControl and keeps a drag-and-drop
 * message filter registered only while the control is alive.
 */
using System.Windows.Forms;

namespace WPSMaker.View.Dialogs.JointDesign.CadEditor {
    public partial class FormWrapper : UserControl {
        private DragAndDropMessageFilter dragAndDropMessageFilter;
        public FormWrapper() {
            dragAndDropMessageFilter = new DragAndDropMessageFilter();
            Application.AddMessageFilter(dragAndDropMessageFilter);
            InitializeComponent();
            // Removing the filter on dispose keeps it from outliving this control.
            Disposed += (s, e) => Application.RemoveMessageFilter(dragAndDropMessageFilter);
        }
    }
}
