/*
 * Holds thermal efficiency values as parameters, rebuilt from the thermal efficiency metadata in
 * MetadataManager.
 */
using System;
using System.Collections.Generic;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class ThermalEfficiencySettings
    {
        private List<Parameter> thermalEfficiencies;
        public ThermalEfficiencySettings()
        {
            // Set through the property, so the backing field is not null after construction.
            ThermalEfficiencies = new List<Parameter>();
        }
        public List<Parameter> ThermalEfficiencies
        {
            get
            {
                return thermalEfficiencies;
            }
            set
            {
                if (thermalEfficiencies != value)
                {
                    thermalEfficiencies = value;
                }
            }
        }
        public void CreateNew()
        {
            // This method creates new instances in such a way that no
            // binding is broken.
            var metadata = Model.MetadataManager.Instance.Data.ThermalEfficiencyMetadata;
            // Appends one new parameter per metadata entry, in metadata order, to the emptied
            // list. An empty metadata list leaves the collection empty.
            ThermalEfficiencies.Clear();
            metadata.ParameterMetadatas.ForEach(e => ThermalEfficiencies.Add(Util.ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
        }
    }
}
