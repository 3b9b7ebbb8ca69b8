/*
 * Receives the CAD editor's COM events and forwards each one to the owning AxSgCADEditor wrapper
 * as a .NET event.
 */
namespace AxCADEditorLib {
    using System.Runtime.InteropServices;
    
    
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class AxSgCADEditorEventMulticaster : CADEditorLib.ISgCADEditorEvents {
        
        private AxCADEditorLib.AxSgCADEditor parent;

        public AxSgCADEditorEventMulticaster(AxCADEditorLib.AxSgCADEditor parent) {
            this.parent = parent;
        }
        
        public virtual void OnProcess(string aXML) {
            AxCADEditorLib.ISgCADEditorEvents_OnProcessEvent e = new AxCADEditorLib.ISgCADEditorEvents_OnProcessEvent(aXML);
            // The wrapper, not this multicaster, is passed as the sender, so subscribers see the
            // control they attached their handler to.
            parent.RaiseOnOnProcess(parent, e);
        }
    }
}
