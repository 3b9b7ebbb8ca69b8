// Stand-in for the COM interop types of the CAD editor ActiveX control (CADEditorLib type library).
// The control itself is a CAD system and is not part of this build; these are the interfaces,
// delegate and event sink that Interop.CADEditorLib and AxInterop.CADEditorLib use.
namespace CADEditorLib {
    using System.Runtime.InteropServices;

    [ComImport, Guid("7E8C8B7A-4E2B-4C1B-9F6E-3C1D2B0A9E11"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IsgStringConverter {
    }

    [ComImport, Guid("5B0C3F0E-2D7A-4F61-8C55-9A1E6B4D2C37"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ISgCADEditor {
        [DispId(1)]
        string ProcessXML(string aInput);
        [DispId(2)]
        IsgStringConverter Converter();
    }

    [ComImport, Guid("1E79ED66-1F5E-444F-90F0-6AD076AD3E77"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ISgCADEditorEvents {
        [DispId(1)]
        void OnProcess(string aXML);
    }

    [ComVisible(false)]
    public delegate void ISgCADEditorEvents_OnProcessEventHandler(string aXML);

    [ComEventInterface(typeof(ISgCADEditorEvents), typeof(ISgCADEditorEvents_EventProvider)), ComVisible(false)]
    public interface ISgCADEditorEvents_Event {
        event ISgCADEditorEvents_OnProcessEventHandler OnProcess;
    }

    [ClassInterface(ClassInterfaceType.None)]
    public sealed class ISgCADEditorEvents_SinkHelper : ISgCADEditorEvents {
        public ISgCADEditorEvents_OnProcessEventHandler m_OnProcessDelegate;
        public int m_dwCookie;

        internal ISgCADEditorEvents_SinkHelper() {
        }

        public void OnProcess(string aXML) {
            if (m_OnProcessDelegate != null) {
                m_OnProcessDelegate(aXML);
            }
        }
    }
}
