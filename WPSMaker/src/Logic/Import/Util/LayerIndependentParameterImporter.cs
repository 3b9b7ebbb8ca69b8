/*
 * Copies document-wide values from the legacy XML into a WpsDocument: head data, weld data, heat
 * treatment, joint drawing and remark. Each Set method is independent and reads the XML element it
 * needs directly. Setter helper classes map each domain parameter name to a legacy element name,
 * field by field. Heat-treatment values are first flattened into a dictionary by
 * GetWaermebehandlungsLegacyParameters. SetHeatTreatment and SetWeldDataHeatParameters each build
 * that dictionary anew on every call.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util
{
    public class LayerIndependentParameterImporter
    {
        private WpsDocument importedWpsDocument;

        private System.IO.StreamWriter logging;

        private XElement wpsDocumentXml;

        public LayerIndependentParameterImporter(WpsDocument importedWpsDocument, XElement wpsDocumentXml, System.IO.StreamWriter logging) {
            this.importedWpsDocument = importedWpsDocument;
            this.wpsDocumentXml = wpsDocumentXml;
            this.logging = logging;
        }

        /// <summary>
        /// This method has no try block, so any exception raised while building or calling the
        /// setter reaches the caller.
        /// </summary>
        public void SetHeadData() {
            XElement headData = wpsDocumentXml.Element("Kopfdaten");
            ParameterSetterX headDataSetter = new ParameterSetterX(
                    importedWpsDocument.HeadData.Parameters,
                    headData,
                    logging,
                    "Head Data"
                );
            headDataSetter.SetParameter("Designation", "Bezeichnung");
            headDataSetter.SetParameter("WPSNumber", "WPS_Nummer");
            headDataSetter.SetParameter("Revision", "Revision");
        }

        public void SetHeatTreatment() {
            try
            {
                // One try covers all seven fields. An exception while reading the dictionary or in
                // any SetParameter call stops the remaining fields and logs a single line. The
                // third argument is a second legacy key, passed for three fields and null for the
                // rest.
                Dictionary<string, string> heatTreatment = GetWaermebehandlungsLegacyParameters();
                HeatTreatmentParameterSetter heatTreatmentSetter = new HeatTreatmentParameterSetter(importedWpsDocument, heatTreatment, logging);

                heatTreatmentSetter.SetParameter("ProcessType", "Verfahren", null);
                heatTreatmentSetter.SetParameter("HeatingMethod", "Art_Waermebehandlung", null);
                heatTreatmentSetter.SetParameter("HeatingRate", "Aufheizrate", "Einheit_Aufheizrate");
                heatTreatmentSetter.SetParameter("HoldTemperature", "Haltetemperatur", null);
                heatTreatmentSetter.SetParameter("HoldTime", "Haltezeit", "Einheit_Haltezeit");
                heatTreatmentSetter.SetParameter("CoolingMethod", "Art_Abkuehlung", null);
                heatTreatmentSetter.SetParameter("CoolingRate", "Abkuehlrate", "Einheit_Abkuehlrate");
            }
            catch (Exception ex)
            {
                logging.WriteLine("Error   : HeatTreatment: " + ex.Message + " Using default values");
            }
        }

        public void SetJointDrawing(string filename) {
            // The filename reaches only SetJointDrawingWB. The four steps run in this order on the
            // same JointDrawing object.
            JointDrawingImporter importer = new JointDrawingImporter(importedWpsDocument.JointData.JointDrawing, wpsDocumentXml, logging);
            importer.SetJointDrawingDesign();
            importer.SetJointDrawingWB(filename);
            importer.SetJointDrawingJDBmp();
            importer.SetJointDrawingWBBmp();
        }

        public void SetRemark()
        {
            try {
                importedWpsDocument.JointData.Remark.RichXAMLText = wpsDocumentXml.Element("Bemerkung").Value;
                // The length is taken from the text just stored. If "Bemerkung" is missing,
                // Element returns null, the Value access throws, and neither property is changed.
                importedWpsDocument.JointData.Remark.RichTextLength = importedWpsDocument.JointData.Remark.RichXAMLText.Length;
            }
            catch (Exception ex)
            {
                logging.WriteLine("ERROR:   Joint Design , Field \"Remarks\": " + ex.Message);
            }
        }

        public void SetWeldData() {
            // Logged on every call, before any field is read.
            logging.WriteLine("INFO: Weld data labels imported using default data.");
            XElement weldData = wpsDocumentXml.Element("Stammdaten");
            // The first eight custom text fields go through the label-resetting setter and the
            // remaining fields through the plain ParameterSetterX. Both setters write into the
            // same WeldData parameter list from the same "Stammdaten" element.
            LabelResetingParameterSetterX weldDataSetter = new LabelResetingParameterSetterX(
                    importedWpsDocument.WeldData.Parameters,
                    weldData,
                    logging,
                    "Weld Data"
                );

            weldDataSetter.SetParameter("CustomTextField1", "Ort");
            weldDataSetter.SetParameter("CustomTextField2", "WPAR-Nr");
            weldDataSetter.SetParameter("CustomTextField3", "Schweisserqualifikation");
            weldDataSetter.SetParameter("CustomTextField4", "Kunde");
            weldDataSetter.SetParameter("CustomTextField5", "Auftragsnummer");
            weldDataSetter.SetParameter("CustomTextField6", "Zeichnungsnummer");
            weldDataSetter.SetParameter("CustomTextField7", "Teilenummer");
            weldDataSetter.SetParameter("CustomTextField8", "Pruefer");

            ParameterSetterX weldDataSetterWithoutLabeling = new ParameterSetterX(
                                importedWpsDocument.WeldData.Parameters,
                                weldData,
                                logging,
                                "Weld data"
                            );

            weldDataSetterWithoutLabeling.SetParameter("WeldingProcess", "Schweissprozess");
            weldDataSetterWithoutLabeling.SetParameter("PreparationCleaning", "Vorbereitung");
            weldDataSetterWithoutLabeling.SetParameter("RootPassPreperation", "Bearbeitung_Wurzel");
            weldDataSetterWithoutLabeling.SetParameter("BaseMetal1", "Grundwerkstoff_1");
            weldDataSetterWithoutLabeling.SetParameter("BaseMetal2", "Grundwerkstoff_2");
            weldDataSetterWithoutLabeling.SetParameter("PlateThickness", "Blechdicke");
            weldDataSetterWithoutLabeling.SetParameter("OutsideDiameter", "Aussendurchmesser");
        }

        public void SetWeldDataHeatParameters()
        {
            try
            {
                Dictionary<string, string> heatTreatment = GetWaermebehandlungsLegacyParameters();
                // Each temperature has its own try and its own dictionary read, so a missing
                // "Vorwaerm" entry does not stop "Zwischenlage" from being imported.
                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName("PreheatTemperature", importedWpsDocument.WeldData.Parameters), heatTreatment["Vorwaerm"], false);
            }
            catch (Exception ex)
            {
                logging.WriteLine("Error   : PreheatTemperature: " + ex.Message + " Using default values");
            }

            try
            {
                Dictionary<string, string> heatTreatment = GetWaermebehandlungsLegacyParameters();
                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName("IntermediatePassTemperature", importedWpsDocument.WeldData.Parameters), heatTreatment["Zwischenlage"], false);
            }
            catch (Exception ex)
            {
                logging.WriteLine("Error   : IntermediatePassTemperature: " + ex.Message + " Using default values");
            }
        }

        private Dictionary<string, string> GetWaermebehandlungsLegacyParameters()
        {
            // Throws NullReferenceException if "Parameterliste" or "Waermebehandlung" is missing;
            // both callers catch it and log.
            IEnumerable<XElement> waermeBehandlung = wpsDocumentXml.Element("Parameterliste").Element("Waermebehandlung").Elements();
            Dictionary<string, string> parseWaermeBehandlung = new Dictionary<string, string>();

            foreach (XElement par in waermeBehandlung)
            {
                // The indexer overwrites, so if two child elements share a name the later value
                // wins. The per-layer dictionary uses Add instead and throws in that case.
                parseWaermeBehandlung[par.Name.LocalName] = par.Value;
            }

            return parseWaermeBehandlung;
        }
    }
}
