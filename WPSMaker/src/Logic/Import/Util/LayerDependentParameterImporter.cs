/*
 * Reads one layer's legacy values out of the imported XML document and writes them into that
 * layer's domain parameters. The constructor flattens every element named "Lage" plus the layer
 * number under "Parameterliste" into a name-to-value dictionary. Each public Set or Import method
 * then looks up its keys in that one shared snapshot. Most setters catch their own exceptions and
 * log them with the layer number, leaving the parameter as it was; ImportWeldingProcessParameters
 * and CalculateHeatInput catch nothing. SetWeldingPositions reads the document-level "Stammdaten"
 * element instead, so every layer gets the same positions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util {
    public class LayerDependentParameterImporter
    {
        private Domain.Layer layer;

        private int layerNr;

        /// <summary>
        /// Built once in the constructor by GetLegacyParametersOfLayer. Keys are the names of first
        /// child elements; values are their text.
        /// </summary>
        private Dictionary<string, string> legacyParameters;

        private System.IO.StreamWriter logging;

        private XElement wpsDocumentXml;

        /// <summary>
        /// The dictionary is built eagerly here. An XML document without a "Parameterliste" element
        /// therefore makes the constructor throw a NullReferenceException, rather than failing
        /// later in a setter.
        /// </summary>
        public LayerDependentParameterImporter(Domain.Layer layer, XElement wpsDocumentXml, System.IO.StreamWriter logging, int layerNr)
        {
            this.layer = layer;
            this.wpsDocumentXml = wpsDocumentXml;
            this.logging = logging;
            this.layerNr = layerNr;
            legacyParameters = GetLegacyParametersOfLayer();
        }

        /// <summary>
        /// Reads layer.WeldingProcess at call time, so the heat input reflects whatever process and
        /// parameters the layer holds at that moment. A layer without a process is skipped with no
        /// log entry.
        /// </summary>
        public void CalculateHeatInput(WpsDocument wpsDocument)
        {
            WeldingProcess weldingProcess = layer.WeldingProcess;
            if (weldingProcess != null)
            {
                weldingProcess.UpdateHeatInputCalculation(wpsDocument.ThermalEfficiencySettings);
            }
        }

        public void ImportWeldingProcessParameters()
        {
            // Only the first space-separated token selects the importer, e.g. "135 xyz" gives
            // "135". A missing "Prozess" key throws KeyNotFoundException to the caller, since this
            // method has no try block.
            string wp = legacyParameters["Prozess"].Split(' ').First();

            switch (wp) {
                case "15":
                    WeldingProcessParameterImporter.Import15PlasmaArcWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "72":
                    WeldingProcessParameterImporter.Import72ElectroslagWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "111":
                    WeldingProcessParameterImporter.Import111ManualMetalArcWeldingWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "114":
                    WeldingProcessParameterImporter.Import114SelfShieldedTubularCoredArcWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "121":
                    WeldingProcessParameterImporter.Import121SubmergedArcWeldingWithOneWireElectrodeParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "122":
                    WeldingProcessParameterImporter.Import122SubmergedArcWeldingWithStripElectrodeParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "123":
                    WeldingProcessParameterImporter.Import123SubmergedArcWeldingWithMultipleWireElectrodeParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "124":
                    WeldingProcessParameterImporter.Import124SubmergedArcWeldingWithMetallicPowderAdditionParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "125":
                    WeldingProcessParameterImporter.Import125SubmergedArcWeldingWithTubularCoredWireParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "131":
                    WeldingProcessParameterImporter.Import131MetalInertGasWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "135":
                    WeldingProcessParameterImporter.Import135MetalActiveGasWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "136":
                    WeldingProcessParameterImporter.Import136TubularCoredWeldingWithActiveGasShieldParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "137":
                    WeldingProcessParameterImporter.Import137TubularCoredMetalArcWeldingWithInertGasShieldParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "141":
                    WeldingProcessParameterImporter.Import141TungstenInertGasWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                case "311":
                    WeldingProcessParameterImporter.Import311OxyAcetyleneWeldingParameters(layer, legacyParameters, logging, layerNr);
                    break;
                // Any token not listed above only writes an error line; this method changes none
                // of the layer's parameters in that case.
                default:
                    logging.WriteLine("ERROR:  Layer " + layerNr + ": Process \"" + legacyParameters["Prozess"] + "\" and its Parameters could not be imported. Using default values.");
                    break;
            }
        }

        public void SetLayerType() {
            try {
                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName("LayerType", layer.Parameters), legacyParameters["Neue_Lage"], false);
            }
            catch (Exception ex) {
                logging.WriteLine("Error   : Layer " + layerNr + ", LayerType: " + ex.Message + " Using default values");
            }
        }

        public void SetPassNumber() {
            try {
                string value = "";

                // Worked example: Raupe_von "2" with Raupe_bis "4" gives "2 - 4"; with Raupe_bis
                // empty or whitespace the value is just "2". A missing key lands in the catch
                // below.
                if (string.IsNullOrWhiteSpace(legacyParameters["Raupe_bis"]))
                {
                    value = legacyParameters["Raupe_von"];
                }
                else {
                    value = legacyParameters["Raupe_von"] + " - " + legacyParameters["Raupe_bis"];
                }

                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName("TestPassNumber", layer.Parameters), value, false);
            }
            catch (Exception ex) {
                logging.WriteLine("Error   : Layer " + layerNr + ", PassNumber: " + ex.Message + " Using default values");
            }
        }

        public void SetWeavingType() {
            try {
                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName("WeavingType", layer.Parameters), legacyParameters["Pendeln"], false);
                // Runs only after the weaving type was set without an exception. If setting it
                // throws, the update is skipped and only the error is logged.
                LayerLogic.UpdateWeavingParameters(layer);
            }
            catch (Exception ex) {
                logging.WriteLine("Error   : Layer " + layerNr + ", WeavingType: " + ex.Message + " Using default values");
            }
        }

        public void SetWeldingPositions() {
            try {
                // Splits on commas without trimming, so "A, B" yields "A" and " B". The value
                // comes from the document level, not from this layer's dictionary.
                string[] positions = wpsDocumentXml.Element("Stammdaten").Element("Schweissposition").Value.Split(',');
                Parameter weldingPositions = ModelTreeHelper.GetParameterForName("WeldingPositions", layer.Parameters);
                // Clearing happens only after both lookups above succeed, so a missing element or
                // parameter leaves the existing positions in place.
                weldingPositions.Values.Clear();
                foreach (string position in positions)
                {
                    weldingPositions.Values.Add(position);
                }
            }
            catch (Exception ex)
            {
                logging.WriteLine("ERROR  : WeldingPosition: " + ex.Message + " Using default values");
            }
        }

        public void SetWeldingProcess()
        {
            // Any exception here leaves the layer's current process unchanged and writes nothing
            // to the log. That includes a missing "Prozess" key and any failure inside
            // SetWeldingProcessForLayer.
            try
            {
                string wp = legacyParameters["Prozess"].Split(' ').First();
                LayerLogic.SetWeldingProcessForLayer(layer, wp);
            }
            catch (Exception)
            {
                //Unimportant process, leave as is.
            }
        }

        private Dictionary<string, string> GetLegacyParametersOfLayer() {
            // Selects elements named "Lage" plus the number, e.g. "Lage3" for layerNr 3. If none
            // exist, the dictionary is empty and every later key lookup throws
            // KeyNotFoundException.
            IEnumerable<XElement> layerElements = wpsDocumentXml.Element("Parameterliste").Elements("Lage" + layerNr);
            Dictionary<string, string> layerParseToDictionary = new Dictionary<string, string>();

            foreach (XElement layerElement in layerElements)
            {
                // Each layer element contributes only its first child: that child's local name
                // becomes the key and its text the value. A layer element without children makes
                // First() throw InvalidOperationException. Two layer elements whose first children
                // share a name make Add throw ArgumentException. Both exceptions escape the
                // constructor.
                layerParseToDictionary.Add(layerElement.Elements().First().Name.LocalName, layerElement.Elements().First().Value);
            }

            return layerParseToDictionary;
        }
    }
}
