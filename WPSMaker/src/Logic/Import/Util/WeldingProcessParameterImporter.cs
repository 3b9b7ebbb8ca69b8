/*
 * Imports legacy per-layer welding parameters into a layer's welding process, with one method per
 * process whose number appears in the method name. Each method builds a fresh
 * ParameterGroupImporter over layer.WeldingProcess with the legacy name-value dictionary, the log
 * writer and the layer number. It then calls the group imports that apply to that process, always
 * starting with filler metal. No importer is kept between calls, so the methods do not affect one
 * another.
 */
using System.Collections.Generic;
using System.IO;
using WPSMaker.Domain;
namespace WPSMaker.Logic.Import.Util
{
    /// <summary>
    /// Static class with no fields; each method works only through its arguments.
    /// </summary>
    public static class WeldingProcessParameterImporter
    {
        /// <summary>
        /// Manual metal arc is the only process here that uses the manual electrical parameter
        /// group instead of the general one. It also imports drying and purging gas.
        /// </summary>
        public static void Import111ManualMetalArcWeldingWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            // layer must not be null, because its WeldingProcess is read here. The same holds in
            // every method below.
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportManualElectricalParametersPGParameters();
            // Purging gas is the last group for 111 and 114.
            importer.ImportPurgingGasPGParameters();
        }
        /// <summary>
        /// Same sequence as 111, except that the general electrical parameter group is used.
        /// </summary>
        public static void Import114SelfShieldedTubularCoredArcWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportPurgingGasPGParameters();
        }
        /// <summary>
        /// Filler metal, drying, electrical and flux groups. The methods for 122 to 125 and for 72
        /// run exactly this sequence too.
        /// </summary>
        public static void Import121SubmergedArcWeldingWithOneWireElectrodeParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            // Only the submerged arc and electroslag methods import the flux group, and none of
            // them imports a gas group.
            importer.ImportSAWFluxPGParameters();
        }
        /// <summary>
        /// Same sequence as 121.
        /// </summary>
        public static void Import122SubmergedArcWeldingWithStripElectrodeParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportSAWFluxPGParameters();
        }
        /// <summary>
        /// Same sequence as 121.
        /// </summary>
        public static void Import123SubmergedArcWeldingWithMultipleWireElectrodeParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportSAWFluxPGParameters();
        }
        /// <summary>
        /// Same sequence as 121.
        /// </summary>
        public static void Import124SubmergedArcWeldingWithMetallicPowderAdditionParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportSAWFluxPGParameters();
        }
        /// <summary>
        /// Same sequence as 121.
        /// </summary>
        public static void Import125SubmergedArcWeldingWithTubularCoredWireParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportSAWFluxPGParameters();
        }
        /// <summary>
        /// Filler metal, electrical, shielding gas, purging gas, MSG pulse and GMAW groups, with no
        /// drying group. The methods for 135, 136 and 137 use the same sequence.
        /// </summary>
        public static void Import131MetalInertGasWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportElectricalParametersPGParameters();
            // Shielding gas comes before purging gas in every method that imports both.
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            // The MSG pulse and GMAW groups are imported only by 131, 135, 136 and 137.
            importer.ImportMSGPulseParametersPGParameters();
            importer.ImportGMAWPGParameters();
        }
        /// <summary>
        /// Same sequence as 131.
        /// </summary>
        public static void Import135MetalActiveGasWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            importer.ImportMSGPulseParametersPGParameters();
            importer.ImportGMAWPGParameters();
        }
        /// <summary>
        /// Same sequence as 131.
        /// </summary>
        public static void Import136TubularCoredWeldingWithActiveGasShieldParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            importer.ImportMSGPulseParametersPGParameters();
            importer.ImportGMAWPGParameters();
        }
        /// <summary>
        /// Same sequence as 131.
        /// </summary>
        public static void Import137TubularCoredMetalArcWeldingWithInertGasShieldParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            importer.ImportMSGPulseParametersPGParameters();
            importer.ImportGMAWPGParameters();
        }
        /// <summary>
        /// After the two gas groups it adds the current process, tungsten electrode and pulse
        /// groups, and it imports no drying group.
        /// </summary>
        public static void Import141TungstenInertGasWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            importer.ImportWIGPlasmaCurrentProcessPGParameters();
            importer.ImportTungstenElectrodePGParameters();
            // Uses the general pulse group rather than the MSG pulse group that the 13x methods
            // use.
            importer.ImportPulseParametersPGParameters();
        }
        /// <summary>
        /// Matches 141 with two additions: drying after filler metal, and plasma gas after purging
        /// gas.
        /// </summary>
        public static void Import15PlasmaArcWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportShieldingGasPGParameters();
            importer.ImportPurgingGasPGParameters();
            // Plasma gas is imported by this method alone.
            importer.ImportPlasmaGasPGParameters();
            importer.ImportWIGPlasmaCurrentProcessPGParameters();
            importer.ImportTungstenElectrodePGParameters();
            // Pulse parameters come last for both 141 and 15, after the tungsten electrode group.
            importer.ImportPulseParametersPGParameters();
        }
        /// <summary>
        /// Only filler metal and the gas welding group are imported. No electrical, drying, flux or
        /// shielding groups are imported for this process.
        /// </summary>
        public static void Import311OxyAcetyleneWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportGasWeldingPGParameters();
        }
        /// <summary>
        /// Electroslag uses the same four groups as submerged arc, flux included.
        /// </summary>
        public static void Import72ElectroslagWeldingParameters(Layer layer, Dictionary<string, string> legacyParameters, StreamWriter logging, int layerNr)
        {
            var importer = new ParameterGroupImporter(layer.WeldingProcess, legacyParameters, logging, layerNr);
            importer.ImportFillerMetalPGParameters();
            importer.ImportDryingPGParameters();
            importer.ImportElectricalParametersPGParameters();
            importer.ImportSAWFluxPGParameters();
        }
    }
}
