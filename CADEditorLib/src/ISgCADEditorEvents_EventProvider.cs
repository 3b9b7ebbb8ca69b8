/*
 * Bridges a COM connection point to a .NET event: each handler added to OnProcess gets its own
 * sink helper, registered through Advise, and the returned cookie is kept so that handler can
 * later be detached. The connection point is looked up on the first add and released once the last
 * sink is removed, so a later add looks it up again. Both accessors lock on the instance while
 * using the shared list and connection point.
 */
namespace CADEditorLib {
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Runtime.InteropServices.ComTypes;
    
    
    internal sealed class ISgCADEditorEvents_EventProvider : ISgCADEditorEvents_Event, IDisposable {
        
        private IConnectionPointContainer m_ConnectionPointContainer;
        
        private ArrayList m_aEventSinkHelpers;
        
        private IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Looks up the connection point for a fixed event interface identifier and starts an empty
        /// helper list; add calls this whenever no connection point is held.
        /// </summary>
        private void Init() {
            IConnectionPoint pCP = null;
            System.Guid aGUID = new System.Guid(new byte[16] { 102, 
                    237, 121, 30, 94, 31, 79, 68, 
                    144, 240, 106, 208, 118, 173, 62, 119});
            this.m_ConnectionPointContainer.FindConnectionPoint(ref aGUID, out pCP);
            this.m_ConnectionPoint = pCP;
            this.m_aEventSinkHelpers = new ArrayList();
        }
        
        public event ISgCADEditorEvents_OnProcessEventHandler OnProcess {
            add {
                bool lockTaken = false;
                try {
                    System.Threading.Monitor.Enter(this, ref lockTaken);
                    if ((this.m_ConnectionPoint == null)) {
                        this.Init();
                    }
                    ISgCADEditorEvents_SinkHelper aEventSinkHelper = new ISgCADEditorEvents_SinkHelper();
                    int dwCookie = 0;
                    // The cookie from Advise is stored on the helper because Unadvise needs it to
                    // detach this particular sink.
                    this.m_ConnectionPoint.Advise(aEventSinkHelper, out dwCookie);
                    aEventSinkHelper.m_dwCookie = dwCookie;
                    aEventSinkHelper.m_OnProcessDelegate = value;
                    this.m_aEventSinkHelpers.Add(aEventSinkHelper);
                }
                finally {
                    if (lockTaken) {
                        System.Threading.Monitor.Exit(this);
                    }
                }
            }
            remove {
                bool lockTaken = false;
                try {
                    System.Threading.Monitor.Enter(this, ref lockTaken);
                    if ((this.m_aEventSinkHelpers != null)) {
                        int nCount = this.m_aEventSinkHelpers.Count;
                        for (int nIndex = 0; (nIndex < nCount); nIndex = (nIndex + 1)) {
                            ISgCADEditorEvents_SinkHelper aEventSinkHelper = ((ISgCADEditorEvents_SinkHelper)(this.m_aEventSinkHelpers[nIndex]));
                            // Only the first helper holding an equal delegate is removed, so a
                            // handler added twice needs two removes.
                            if (((aEventSinkHelper.m_OnProcessDelegate != null) 
                                        && aEventSinkHelper.m_OnProcessDelegate.Equals(value))) {
                                this.m_aEventSinkHelpers.RemoveAt(nIndex);
                                this.m_ConnectionPoint.Unadvise(aEventSinkHelper.m_dwCookie);
                                // nCount is the size before removal, and the loop breaks right
                                // away, so the shifted indexes never matter. If the count was 1,
                                // the list is now empty: the connection point is released and both
                                // fields are nulled, so the next add runs Init again.
                                if ((nCount > 1)) {
                                    break;
                                }
                                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                        }
                    }
                }
                finally {
                    if (lockTaken) {
                        System.Threading.Monitor.Exit(this);
                    }
                }
            }
        }
        
        public ISgCADEditorEvents_EventProvider(object pContainer) {
            this.m_ConnectionPointContainer = ((IConnectionPointContainer)(pContainer));
        }
        
        public void Dispose() {
            // Invokes the Finalize method declared on object, through reflection on this instance,
            // and then tells the garbage collector not to finalize it.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
}
