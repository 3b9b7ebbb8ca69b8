/*
 * Static helpers that change a layer's model in place. They add or remove ElectricalParameters
 * groups for one welding process type, append new or copied layers to a document, replace a
 * layer's welding process, and keep a WeavingParameters group in step with the WeavingType value.
 * New parameters and groups are built by ParameterGeneratorHelper from metadata held by the
 * MetadataManager singleton. None of these methods rebuilds anything itself; WpsDocumentLogic
 * wraps most of them with a Rebuild call.
 */
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Model;
using WPSMaker.Util;

namespace WPSMaker.Logic
{
    public static class LayerLogic
    {
        public static void AddNewElectrode(Layer layer)
        {
            // only for electrical welding processes
            if (layer.WeldingProcess == null ||
                layer.WeldingProcess.Metadata.Number != "123")
                return;

            // The group is built from the global metadata entry for this process number, not from
            // the layer's own process metadata, and a missing entry throws. Each added group is
            // one more set that CalculateHeatInput sums over.
            var weldingProcessMetadata = MetadataManager.Instance.Data.WeldingProcessMetadatas.
                FirstOrDefault(e => e.Number == "123");

            if (weldingProcessMetadata == null)
                throw new KeyNotFoundException("WeldingProcess for Number = 123 not found in metadata");

            var parameterGroup = ParameterGeneratorHelper.CreateNewParameterGroupFromMetadata(
                ModelTreeHelper.GetParameterGroupMetadataForName("ElectricalParameters",
                weldingProcessMetadata.ParameterGroupMetadatas));
            layer.WeldingProcess.ParameterGroups.Add(parameterGroup);
        }

        /// <summary>
        /// Without a source, the layer gets one parameter for each entry of the layer metadata;
        /// with a source, Layer's copy constructor is used. Either way the layer is appended to the
        /// end of the document's Layers.
        /// </summary>
        public static Layer AddNewLayer(WpsDocument wpsDocument, Layer copySouceLayer = null)
        {
            Layer layer;

            if (copySouceLayer == null)
            {
                layer = new Layer();
                MetadataManager.Instance.Data.LayerMetadata.ParameterMetadatas.
                    ForEach(e => layer.Parameters.Add(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
            }
            else
            {
                layer = new Layer(copySouceLayer);
            }

            wpsDocument.JointData.Layers.Add(layer);
            return layer;
        }

        public static void RemoveLastElectode(Layer layer)
        {
            // only for electrical welding processes
            if (layer.WeldingProcess == null || 
                layer.WeldingProcess.Metadata.Number != "123")
                return;

            // Only the last ElectricalParameters group in list order is removed, and nothing
            // happens when there is none. Removing the only group leaves the process with none,
            // and CalculateHeatInput then returns null for it.
            var pgs = layer.WeldingProcess.ParameterGroups.Where(pg =>
                pg.Metadata.Name == "ElectricalParameters").ToList();

            if (pgs.Count > 0)
            {
                layer.WeldingProcess.ParameterGroups.Remove(pgs[pgs.Count - 1]);
            }
        }

        public static void RemoveLayer(WpsDocument wpsDocument, Layer layer)
        {
            wpsDocument.JointData.Layers.Remove(layer);
        }

        public static void SetWeldingProcessForLayer(Layer layer, string weldingProcessNumber)
        {
            // The layer's whole welding process is replaced by a fresh one, so the groups and
            // values of the previous process, extra electrodes included, are dropped.
            var weldingProcessMetadata = MetadataManager.Instance.Data.WeldingProcessMetadatas.FirstOrDefault(e => e.Number == weldingProcessNumber);
            if (weldingProcessMetadata == null)
                throw new KeyNotFoundException("WeldingProcess for Number = " + weldingProcessNumber + " not found in metadata");

            layer.WeldingProcess = ParameterGeneratorHelper.CreateNewWeldingProcessFromMetadata(weldingProcessMetadata);
        }

        internal static void UpdateWeavingParameters(Layer layer)
        {
            var weavingType = ModelTreeHelper.FindParameterForName("WeavingType", layer.Parameters);
            var weavingParameters = ModelTreeHelper.FindParameterGroupByName("WeavingParameters", layer.ParameterGroups);
            // Spaces and case are ignored, so "Weaving Pass" matches as well as "weavingpass". The
            // group is added only when it is missing and is removed for any other value. A layer
            // without a WeavingType parameter is left unchanged.
            if (weavingType != null)
            {
                // A cleared weaving type has no value and is no weaving pass.
                if (((weavingType.Values.FirstOrDefault() as string) ?? "").Replace(" ", "").ToLowerInvariant() ==
                                  "weavingpass")
                {
                    if (weavingParameters == null)
                    {
                        weavingParameters = ParameterGeneratorHelper.CreateNewParameterGroupFromMetadata(
                            ModelTreeHelper.GetParameterGroupMetadataForName("WeavingParameters",
                            MetadataManager.Instance.Data.ParameterGroupMetadatas));
                        layer.ParameterGroups.Add(weavingParameters);
                    }
                }
                else
                {
                    if (weavingParameters != null)
                    {
                        layer.ParameterGroups.Remove(weavingParameters);
                    }
                }
            }
        }
    }
}
