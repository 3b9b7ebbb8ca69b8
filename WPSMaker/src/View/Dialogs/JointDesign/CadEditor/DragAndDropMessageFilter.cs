using System;
using System.Security.Permissions;

namespace WPSMaker.View.Dialogs.JointDesign.CadEditor
{
    //process facade does not allow drag and drop
    //source:
    //http://support.microsoft.com/kb/325335/
    [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
    public class DragAndDropMessageFilter : System.Windows.Forms.IMessageFilter
    {
        /// <summary>
        /// Returning true swallows message 0x233 before it is dispatched, so the editor never
        /// receives it; every other message passes through unchanged.
        /// </summary>
        public bool PreFilterMessage(ref System.Windows.Forms.Message m)
        {
            //IDropUnhandled cAdEditorX.dll %F, ... cause an exception without this override
            if (m.Msg == 0x233)
                return true;
            else
                return false;
        }
    }
}
