/*
 * Holds the XML-serialized configuration metadata: one metadata object per document section, style
 * settings, thermal efficiency, and flat lists of parameter groups and welding processes. After
 * loading, ConnectReferences resolves each welding process's parameter group references by ID into
 * objects from ParameterGroupMetadatas. ResetToFactoryDefaults walks every section, style group,
 * parameter group and welding process. For each parameter metadata it replaces the default label
 * and values with their factory counterparts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;
using System.Xml.Serialization;

namespace WPSMaker.Model {
    [Serializable]
    [XmlRoot(
            Namespace = "http://www.pelletia.de/wps-maker/metadata",
            ElementName = "WPSMakerMetadata"
    )]
    public class Metadata {
        public Metadata() {
            // XmlSerializer runs this constructor before reading the Version attribute, so a file
            // without that attribute keeps "2.0.0".
            this.Version = "2.0.0";

            // Both lists start empty rather than null, so the loops in ConnectReferences and
            // ResetToFactoryDefaults can run even when the file has no entries.
            ParameterGroupMetadatas = new List<ParameterGroupMetadata>();
            WeldingProcessMetadatas = new List<WeldingProcessMetadata>();
        }


        public FootDataMetadata FootDataMetadata { get; set; }

        public HeadDataMetadata HeadDataMetadata { get; set; }

        public HeatTreatmentDataMetadata HeatTreatmentMetadata { get; set; }

        public LayerMetadata LayerMetadata { get; set; }

        public List<ParameterGroupMetadata> ParameterGroupMetadatas { get; set; }

        public PassMetadata PassMetadata { get; set; }

        public StyleSettingsMetadata StyleDataMetadata { get; set; }

        public ThermalEfficiencySettingsMetadata ThermalEfficiencyMetadata { get; set; }

        [XmlAttribute]
        public string Version { get; set; }

        public WeldDataMetadata WeldDataMetadata { get; set; }

        public List<WeldingProcessMetadata> WeldingProcessMetadatas { get; set; }


        /// <summary>
        /// Each call appends to ParameterGroupMetadatas on every welding process, so calling it
        /// twice adds each referenced group twice. If a reference cannot be resolved, the exception
        /// stops the loop and leaves the references resolved before it already added.
        /// </summary>
        public void ConnectReferences() {
            foreach (var weldingProcessMetadata in WeldingProcessMetadatas) {
                foreach (var reference in weldingProcessMetadata.ParameterGroupMetadataReferences) {
                    // suche für jede davon in der liste der parametergroup metadatas eine mit der refid
                    ParameterGroupMetadata metadata = FindParameterGroupByID(reference.RefID);
                    // füge gefundene parametergroup der weldingprocess metadata hinzu.
                    weldingProcessMetadata.ParameterGroupMetadatas.Add(metadata);
                }
            }
        }
        public void ResetToFactoryDefaults() {
            // resetin all the parameters no group
            var noGroupParameterMetadatas = HeadDataMetadata.ParameterMetadatas
                .Union(WeldDataMetadata.ParameterMetadatas)
                .Union(FootDataMetadata.ParameterMetadatas)
                .Union(HeatTreatmentMetadata.ParameterMetadatas)
                .Union(LayerMetadata.ParameterMetadatas)
                .Union(PassMetadata.ParameterMetadatas)
                .Union(ThermalEfficiencyMetadata.ParameterMetadatas).ToList();

            // Union drops duplicates under ParameterMetadata's equality, so an object listed in
            // more than one section is reset once here. The section properties must all be
            // non-null before this runs.
            noGroupParameterMetadatas.ForEach(e => { ResetParameterMetadataToFactoryDefaults(e); });

            // Reseting in the style settings
            foreach (var styleGroup in StyleDataMetadata.ParameterGroupMetadatas)
            {
                foreach (var styleParameter in styleGroup.ParameterMetadatas)
                {
                    ResetParameterMetadataToFactoryDefaults(styleParameter);
                }
            }
            // resetting in the parameter groups
            foreach (var pg in ParameterGroupMetadatas) {
                foreach (var pm in pg.ParameterMetadatas) {
                    ResetParameterMetadataToFactoryDefaults(pm);
                }
            }

            // Reseting in the welding processes
            foreach (var wp in WeldingProcessMetadatas)
            {
                foreach (var pm in wp.ParameterMetadatas)
                {
                    ResetParameterMetadataToFactoryDefaults(pm);
                }
            }
        }

        private static void ResetParameterMetadataToFactoryDefaults(ParameterMetadata pm) {
            pm.DefaultCustomLabel = pm.FactoryDefaultCustomLabel;
            // DefaultValues is rebuilt from FactoryDefaultValues through ParameterCopying, which
            // is given the parameter's Type.
            pm.DefaultValues = ParameterCopying.ParameterValuesCopier(pm.FactoryDefaultValues, pm.Type);
        }

        private ParameterGroupMetadata FindParameterGroupByID(long id) {
            // If several groups share an ID, the first in list order wins. A missing ID is
            // reported as a damaged configuration, with the missing ID in the inner
            // KeyNotFoundException.
            ParameterGroupMetadata metadata = ParameterGroupMetadatas.FirstOrDefault(e => e.ID == id);
            if (metadata == null) {
                throw new MetadataException("The configuration file is damaged.", new KeyNotFoundException("ParameterGroupMetadata with ID = " + id + " not found in configuration."));
            }

            return metadata;
        }
    }
}
