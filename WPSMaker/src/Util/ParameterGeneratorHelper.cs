/*
 * Builds a fresh welding process tree from its metadata: the process first gets one parameter per
 * parameter metadata, then one group per group metadata, and each group fills its own parameters
 * the same way. Every parameter takes its ID, label, unit and default values from its metadata.
 * The values go through ParameterCopying.ParameterValuesCopier, so images are duplicated rather
 * than shared between new objects and their metadata.
 */
using WPSMaker.Domain;

namespace WPSMaker.Util
{
    /// <summary>
    /// Creates new model objects from their metadata, filled with the metadata's defaults.
    /// </summary>
    public static class ParameterGeneratorHelper
    {
        public static Parameter CreateNewParameterFromMetadata(ParameterMetadata metadata)
        {
            return new Parameter
                {
                    ID = metadata.ID,
                    Metadata = metadata,
                    CustomLabel = metadata.DefaultCustomLabel,
                    Unit = metadata.DefaultUnit,
                    Values = ParameterCopying.ParameterValuesCopier(metadata.DefaultValues, metadata.Type)
                };
        }

        public static ParameterGroup CreateNewParameterGroupFromMetadata(ParameterGroupMetadata metadata)
        {
            var parameterGroup = new ParameterGroup { ID = metadata.ID, Metadata = metadata };
            // The parameters keep the order of the metadata list.
            metadata.ParameterMetadatas.ForEach(e => parameterGroup.Parameters.Add(CreateNewParameterFromMetadata(e)));
            return parameterGroup;
        }

        /// <summary>
        /// One parameter group per group of the process, e.g. a single electrode.
        /// </summary>
        public static WeldingProcess CreateNewWeldingProcessFromMetadata(WeldingProcessMetadata metadata)
        {
            var weldingProcess = new WeldingProcess { ID = metadata.ID, Metadata = metadata };
            metadata.ParameterMetadatas.ForEach(e => weldingProcess.Parameters.Add(CreateNewParameterFromMetadata(e)));
            // The groups are added after the process's own parameters, also in metadata order.
            metadata.ParameterGroupMetadatas.ForEach(e => weldingProcess.ParameterGroups.Add(CreateNewParameterGroupFromMetadata(e)));
            return weldingProcess;
        }
    }
}
