/*
 * Hosts a COM ActiveX control, identified by its CLSID, inside Windows Forms by overriding
 * AxHost's hooks. AttachInterfaces casts the control object into ocx, and CreateSink connects an
 * event sink to it through a connection point, which DetachSink later disconnects. ProcessXML and
 * Converter forward to ocx, and they throw InvalidActiveXStateException while it is null.
 * OnProcess subscribers are kept in one delegate field that is updated without locks, and
 * RaiseOnOnProcess invokes them.
 */
namespace AxCADEditorLib
{
    [
        System.Windows.Forms.AxHost.ClsidAttribute("{7117dfc1-ad2a-46c9-80e0-1105ff21f19b}")
        ,System.ComponentModel.DesignTimeVisible(true)
        
    ]
    public class AxSgCADEditor : System.Windows.Forms.AxHost
    {
        /// <summary>
        /// Stays null until AttachInterfaces succeeds, and each forwarding method checks it first.
        /// </summary>
        private CADEditorLib.ISgCADEditor ocx;

        /// <summary>
        /// The base constructor gets the same CLSID as the class attribute, written without braces.
        /// </summary>
        public AxSgCADEditor() : base("7117dfc1-ad2a-46c9-80e0-1105ff21f19b")
        {
        }

        private ISgCADEditorEvents_OnProcessEventHandler onProcessHandler;
        public event ISgCADEditorEvents_OnProcessEventHandler OnProcess
        {
            // A compare-and-swap loop combines the new handler with a snapshot of the field. It
            // publishes the result only if the field still holds that snapshot, and otherwise
            // retries with the newer value, so concurrent subscriptions are not lost.
            add
            {
                ISgCADEditorEvents_OnProcessEventHandler expected;
                ISgCADEditorEvents_OnProcessEventHandler current = onProcessHandler;
                do
                {
                    expected = current;
                    ISgCADEditorEvents_OnProcessEventHandler combined =
                        System.Delegate.Combine(expected, value) as ISgCADEditorEvents_OnProcessEventHandler;
                    current = System.Threading.Interlocked.CompareExchange(ref onProcessHandler, combined, expected);
                } while (!object.ReferenceEquals(current, expected));
            }

            // Mirrors add. Delegate.Remove yields null when the last handler is removed, which
            // leaves the field null.
            remove
            {
                ISgCADEditorEvents_OnProcessEventHandler expected;
                ISgCADEditorEvents_OnProcessEventHandler current = onProcessHandler;
                do
                {
                    expected = current;
                    ISgCADEditorEvents_OnProcessEventHandler remaining =
                        System.Delegate.Remove(expected, value) as ISgCADEditorEvents_OnProcessEventHandler;
                    current = System.Threading.Interlocked.CompareExchange(ref onProcessHandler, remaining, expected);
                } while (!object.ReferenceEquals(current, expected));
            }
        }

        public virtual string ProcessXML(string aInput)
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ProcessXML", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.ProcessXML(aInput);
        }

        public virtual CADEditorLib.IsgStringConverter Converter()
        {
            if ((this.ocx == null))
            {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Converter", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Converter();
        }

        AxSgCADEditorEventMulticaster eventMulticaster;

        System.Windows.Forms.AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// Any exception is swallowed, which can leave cookie null. DetachSink's own catch then
        /// absorbs the failure when it calls Disconnect.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                this.eventMulticaster = new AxSgCADEditorEventMulticaster(this);
                this.cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(CADEditorLib.ISgCADEditorEvents));
            }

            catch (System.Exception)
            {
            }
        }

        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }

            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// A failed cast is swallowed and leaves ocx null, so later calls to ProcessXML or
        /// Converter throw.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                this.ocx = ((CADEditorLib.ISgCADEditor)(this.GetOcx()));
            }

            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Calls the subscribed handlers in the order they were added, and does nothing when none
        /// are attached.
        /// </summary>
        internal void RaiseOnOnProcess(object sender, ISgCADEditorEvents_OnProcessEvent e)
        {
            if ((this.onProcessHandler != null))
            {
                this.onProcessHandler(sender, e);
            }
        }
    }

    
    public class ISgCADEditorEvents_OnProcessEvent
    {
        /// <summary>
        /// Public field that carries the XML text passed with the event.
        /// </summary>
        public string aXML;
        public ISgCADEditorEvents_OnProcessEvent(string aXML)
        {
            this.aXML = aXML;
        }
    }
    
    public delegate void ISgCADEditorEvents_OnProcessEventHandler(object sender, ISgCADEditorEvents_OnProcessEvent e);
}
