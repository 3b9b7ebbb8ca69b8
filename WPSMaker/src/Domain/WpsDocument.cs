/*
 * Acts as the XML root object that owns a document's settings and its head, weld, joint, heat
 * treatment and foot data. The constructor stamps the format version, the configuration version
 * and the current culture, and creates every section, so later calls can reach the sections
 * without null checks. Parameter.Metadata is not serialized, so after loading, SetupMetadata has
 * to reattach metadata from MetadataManager by ID before code such as Parameter.NativeName or
 * TypeEquals reads it. Change tracking uses IsDirty and three events: Rebuild, MakeDirty and
 * ResetDirty drive RebuildRequired and DirtyChanged, and WeldingProcessChanged raises
 * SelectedProcessChanged.
 */
using System;

using System.Collections.Generic;


using System.Linq;

using System.Threading;

using System.Windows.Interop;

using System.Xml.Serialization;


using WPSMaker.Domain.Interface;

using WPSMaker.Model;

using WPSMaker.Util;


using WPSCommon.Util.Localization;


namespace WPSMaker.Domain
{
    /// <summary>
    /// Represents the Xml root element.
    /// Contains all neccessary data to create a wps document.
    /// Initializes a new wps document with all necessary lists,
    /// when the default constructor is used.
    /// </summary>
    [Serializable]
    [XmlRoot(
        Namespace = "http://www.pelletia.de/wps-maker/wpsx", 
        ElementName = "WpsDocumentFile")
    ]
    public class WpsDocument
        : 
        IWpsDocumentActions,
        IWpsDocumentResources
    {
        // --------------------------------------------------------------------
        /// <summary>
        /// Current version of the document file.
        /// </summary>
        [XmlIgnore]
        public const string VERSION_STRING = "2.2.0";

        // --------------------------------------------------------------------
        /// <summary>
        /// Standard ctor.
        /// </summary>
        public WpsDocument()
            : base()
        {
            // XmlSerializer runs this constructor before it sets properties, so a loaded file's
            // Version attribute overwrites this stamp.
            Version = VERSION_STRING;
            // This reads the MetadataManager singleton, so every construction touches the
            // configuration data, including construction during deserialization.
            MetadataVersion = MetadataManager.Instance.Data.Version;
            // Save the language of the document
            this.Language = Thread.CurrentThread.CurrentCulture.Name;

            // When a section element is present in a file, the serializer assigns a freshly read
            // instance over the one created here. When it is absent, this empty instance remains.
            DocumentSettings = new DocumentSettings();
            StyleSettings = new StyleSettings();
            ThermalEfficiencySettings = new ThermalEfficiencySettings();

            HeadData = new HeadData();
            WeldData = new WeldData();
            JointData = new JointData();
            HeatTreatmentData = new HeatTreatmentData();
            FootData = new FootData();
        } // WpsDocument()

        // --------------------------------------------------------------------
        /// <summary>
        /// Occurs, when the value of DirtyChanged property changes.
        /// Clients can subscribe to the event.
        /// </summary>
        public event EventHandler DirtyChanged;
        /// <summary>
        /// Occurs, when a data structure change affects the drawing.
        /// The drawing has to be rebuild and refreshed.
        /// </summary>
        public event EventHandler RebuildRequired;
        /// <summary>
        /// Raised only by WeldingProcessChanged.
        /// </summary>
        public event EventHandler SelectedProcessChanged;

        public DocumentSettings DocumentSettings { get; set; }
        public FootData FootData { get; set; }
        public HeadData HeadData { get; set; }
        public HeatTreatmentData HeatTreatmentData { get; set; }
        /// <summary>
        /// While true, Rebuild does nothing at all. It is not saved with the document.
        /// </summary>
        [XmlIgnore]
        public bool InternalChanges { get; set; }
        /// <summary>
        /// Changed only through MakeDirty and ResetDirty, and never serialized, so a freshly loaded
        /// document starts out clean.
        /// </summary>
        [XmlIgnore]
        public bool IsDirty { get; private set; }
        public JointData JointData { get; set; }
        /// <summary>
        /// The language/culture code.
        /// </summary>
        [XmlAttribute]
        public string Language { get; set; }
        [XmlAttribute]
        public string MetadataVersion { get; set; }
        public StyleSettings StyleSettings { get; set; }
        public ThermalEfficiencySettings ThermalEfficiencySettings { get; set; }
        /// <summary>
        /// The version of the document structure.
        /// </summary>
        [XmlAttribute]
        public string Version { get; set; }
        public WeldData WeldData { get; set; }

        // --------------------------------------------------------------------
        public void CreateNew()
        {
            // Each section handles its own initialisation. This method only fans the call out in a
            // fixed order.
            DocumentSettings.CreateNew();
            StyleSettings.CreateNew();
            ThermalEfficiencySettings.CreateNew();

            HeadData.CreateNew();
            WeldData.CreateNew();
            JointData.CreateNew();
            HeatTreatmentData.CreateNew();
            FootData.CreateNew();
        } // CreateNew()

        // --------------------------------------------------------------------
        /// <summary>
        /// Set document modified. Only raises an event, if the
        /// document dirty state changes.
        /// </summary>
        public void MakeDirty()
        {
            // This guard makes repeated calls cheap and ensures DirtyChanged fires only on the
            // transition from clean to dirty.
            if ( !IsDirty ) 
            {
                IsDirty = true;
                RaiseDirtyChanged();
            }
        } // MakeDirty()

        // --------------------------------------------------------------------
        public void Rebuild()
        {
            // Returning early also skips MakeDirty, so changes made while InternalChanges is set
            // do not mark the document modified.
            if ( InternalChanges ) return;
            
            if ( RebuildRequired != null ) 
            {
                // Handlers run before MakeDirty, so during a rebuild they still see the previous
                // IsDirty value.
                RebuildRequired( this, EventArgs.Empty );
            }
            MakeDirty();
        } // Rebuild()


        // --------------------------------------------------------------------
        public void ResetDirty()
        {
            // Unlike MakeDirty, this raises DirtyChanged every time, even when the document was
            // already clean.
            IsDirty = false;
            RaiseDirtyChanged();
        } // ResetDirty()


        // --------------------------------------------------------------------
        public void SetDefaultValues()
        {
            // Only the head and foot sections receive defaults here.
            HeadData.SetDefaultValues();
            FootData.SetDefaultValues();
        } // SetDefaultValues()

        // --------------------------------------------------------------------
        public void SetupMetadata() 
        {
            StyleSettingsMetadata styleMetadata = MetadataManager.Instance.Data.StyleDataMetadata;

            // Style groups are resolved against the style metadata's own group list, not the
            // general ParameterGroupMetadatas used for layer groups.
            StyleSettings.Styles.ForEach(
                delegate(ParameterGroup e)
                { 
                    connectStyleSettingsMetadata(e); 
                });
            
            HeadDataMetadata headDataMetadata = MetadataManager.Instance.Data.HeadDataMetadata;

            // Each section's parameters are matched only within that section's metadata list. An
            // ID defined only in another section throws InvalidWpsDocumentException.
            HeadData.Parameters.ForEach(
                delegate(Parameter e) 
                { 
                    connectParameterMetaData(e, headDataMetadata.ParameterMetadatas ); 
                });

          WeldDataMetadata weldDataMetadata = MetadataManager.Instance.Data.WeldDataMetadata;

            WeldData.Parameters.ForEach(
                delegate(Parameter e) 
                { 
                    connectParameterMetaData(e, weldDataMetadata.ParameterMetadatas );
                });

          FootDataMetadata footDataMetadata = MetadataManager.Instance.Data.FootDataMetadata;

            FootData.Parameters.ForEach(
                delegate(Parameter e) 
                { 
                    connectParameterMetaData(e, footDataMetadata.ParameterMetadatas ); 
                });

            HeatTreatmentDataMetadata heatTreatmentMetadata = MetadataManager.Instance.Data.HeatTreatmentMetadata;

            HeatTreatmentData.Parameters.ForEach(
                delegate(Parameter e) 
                { 
                    connectParameterMetaData(e, heatTreatmentMetadata.ParameterMetadatas );
                });

            ThermalEfficiencySettingsMetadata thermalEfficiencyMetadata = MetadataManager.Instance.Data.ThermalEfficiencyMetadata;

            ThermalEfficiencySettings.ThermalEfficiencies.ForEach(
                delegate(Parameter e) 
                { 
                    connectParameterMetaData(e, thermalEfficiencyMetadata.ParameterMetadatas); 
                });


            LayerMetadata layerMetadata = MetadataManager.Instance.Data.LayerMetadata;

            // For each layer, its direct parameters are connected first, then its parameter
            // groups, then its welding process, if it has one.
            foreach(Layer layer in JointData.Layers)
            {
                layer.Parameters.ForEach(
                    delegate(Parameter e) 
                    { 
                        connectParameterMetaData(e, layerMetadata.ParameterMetadatas ); 
                    });

                // ToList materialises the groups into a List so that List.ForEach can be used.
                layer.ParameterGroups.ToList<ParameterGroup>()
                    .ForEach(
                        delegate(ParameterGroup e)
                        { 
                            connectParameterGroupMetadata(e); 
                        });
    
                    // A layer without a welding process skips this whole block.
                    if ( layer.WeldingProcess != null ) 
                    {
                    // This lookup throws a plain KeyNotFoundException rather than the
                    // InvalidWpsDocumentException raised by the other lookups, so callers that
                    // catch only the latter will not catch this one.
                    WeldingProcessMetadata wpm = findWeldingProcessMetadata( layer.WeldingProcess.ID ); 
                    // The process metadata is assigned first, and its ParameterMetadatas list is
                    // then used to resolve the process's own parameters.
                    layer.WeldingProcess.Metadata = wpm;

                    layer.WeldingProcess.Parameters.ForEach(
                        delegate(Parameter e)
                        { 
                            connectParameterMetaData(e, wpm.ParameterMetadatas ); 
                        });

                    layer.WeldingProcess.ParameterGroups.ToList<ParameterGroup>()
                        .ForEach( 
                            delegate(ParameterGroup e)
                            {
                                connectParameterGroupMetadata(e);
                            });
                    }

            }
            foreach(Pass pass in JointData.Passes)
            {
                // Every pass uses the same PassMetadata list. It is read again on each iteration.
                PassMetadata passDataMetadata = MetadataManager.Instance.Data.PassMetadata;

                pass.Parameters.ForEach(
                    delegate(Parameter e) 
                    { 
                        connectParameterMetaData(e, passDataMetadata.ParameterMetadatas); 
                    });
            }
        } // SetupMetadata()


        // --------------------------------------------------------------------
        private static void connectParameterGroupMetadata(ParameterGroup pg)
        {
            // Looks up the group's ID in the configuration-wide group list. If IDs are duplicated,
            // the first match wins.
            ParameterGroupMetadata pgm = MetadataManager.Instance.Data.ParameterGroupMetadatas.FirstOrDefault(e => e.ID == pg.ID);

            if ( pgm == null ) 
            {
                // Throwing stops SetupMetadata part way, and anything connected before this point
                // keeps its metadata.
                throw new InvalidWpsDocumentException(
                    UILocalizer.Instance.Localize("ui.TheDocumentIsDamagedOrNotCompatible"),
                    new KeyNotFoundException("ParameterGroupMetadata for ID = " + pg.ID + " not found in configuration.")
                    );
            }
            else 
            {
                // The group gets its metadata before its parameters, which are resolved against
                // that group's own parameter list.
                pg.Metadata = pgm;
                pg.Parameters.ForEach(
                    delegate(Parameter e) 
                    { 
                        connectParameterMetaData(e, pgm.ParameterMetadatas); 
                    });
            }
        } // connectParameterGroupMetadata()


        // --------------------------------------------------------------------
        private static void connectParameterMetaData(
            Parameter e, 
            List<ParameterMetadata> list)
        {
            // If the list holds duplicate IDs, the first match is used.
            ParameterMetadata pm = list.FirstOrDefault(i => i.ID == e.ID);

            if ( pm == null) 
            {
                throw new InvalidWpsDocumentException(
                    UILocalizer.Instance.Localize("ui.TheDocumentIsDamagedOrNotCompatible"),
                    new KeyNotFoundException("ParameterMetadata for ID = " + e.ID + " not found in configuration."));
            }
            
            // Metadata is assigned only when a match is found. On failure the exception leaves the
            // parameter's previous Metadata as it was.
            e.Metadata = pm;
        } // connectParameterMetaData()


        // --------------------------------------------------------------------
        private static void connectStyleSettingsMetadata(ParameterGroup pg)
        {
            // This works like connectParameterGroupMetadata but searches only the style metadata's
            // groups.
            ParameterGroupMetadata pgm = MetadataManager.Instance.Data
                .StyleDataMetadata.ParameterGroupMetadatas.FirstOrDefault(
                    e => e.ID == pg.ID);

            if (pgm == null) 
            {
                throw new InvalidWpsDocumentException(
                    UILocalizer.Instance.Localize("ui.TheDocumentIsDamagedOrNotCompatible"),
                    new KeyNotFoundException("StyleTagsMetadatas for ID = " + pg.ID + " not found in configuration.")
                    );
            }
            else 
            {
                pg.Metadata = pgm;
                pg.Parameters.ForEach(
                    delegate(Parameter e) 
                    { 
                        connectParameterMetaData(e, pgm.ParameterMetadatas); 
                    });
            }
        } // connectStyleSettingsMetadata()


        // --------------------------------------------------------------------
        private static WeldingProcessMetadata findWeldingProcessMetadata(long ID)
        {
            // Looks up by ID across all configured welding processes, and the first match is
            // returned.
            WeldingProcessMetadata result = MetadataManager.Instance.Data
                .WeldingProcessMetadatas.FirstOrDefault(e => e.ID == ID);

            if ( result == null )
            {
                throw new KeyNotFoundException("WeldingProcessMetadata for ID = " + ID + " not found in configuration.");
            }
            else 
            {
                return result;
            }
        } // findWeldingProcessMetadata()

        // --------------------------------------------------------------------
        public void WeldingProcessChanged()
        {
            // This only notifies subscribers. It neither marks the document dirty nor requests a
            // rebuild.
            if (SelectedProcessChanged != null )  
            {
                SelectedProcessChanged( this, EventArgs.Empty );
            }
        } // WeldingProcessChanged()


        // --------------------------------------------------------------------
        /// <summary>
        /// Raise the DirtyChanged event.
        /// </summary>
        private void RaiseDirtyChanged()
        {
            // With no subscribers, raising the event does nothing.
            if ( DirtyChanged != null )
            {
                DirtyChanged( this, EventArgs.Empty );
            }
        } // RaiseDirtyChanged()
    } // public class WpsDocument
} // namespace
