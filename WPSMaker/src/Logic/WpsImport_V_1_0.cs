/*
 * Builds a new WPS document from an XML file and writes warnings and notes to a stream the caller
 * supplies. Import starts from an empty document and checks the file suffix and version element,
 * but a mismatch only logs a warning. It then fills the layer-independent data and adds one layer
 * per count read from the root, filling each through its own layer-dependent importer. After the
 * loop it sets the heat parameters and heat treatment that follow the layers.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using WPSMaker.Domain;
using System.IO;
using WPSMaker.Logic.Import.Util;



namespace WPSMaker.Logic
{
    public class WpsImport_V_1_0
    {
        #region Singleton

        /// <summary>
        /// Created lazily on the first read of Instance and kept for the rest of the run.
        /// </summary>
        static WpsImport_V_1_0 _instance = null;
        public static WpsImport_V_1_0 Instance
        {
            get
            {
                if (_instance == null) _instance = new WpsImport_V_1_0();
                return WpsImport_V_1_0._instance;
            }
        }
        #endregion




        public WpsDocument Import(string filename, Stream loggingStream)
        {
            var loggingWriter = new StreamWriter(loggingStream);

            var newDocument = WpsDocumentLogic.CreateNew(false);


            // Import all values

            if (!filename.ToLowerInvariant().EndsWith(".wps"))
            {
                loggingWriter.WriteLine("WARNING: File suffix is not .wps.");
            }

            var wps = XDocument.Load(filename).Root; // root element is <WPS>


            if (wps.Element("WPS_Document_Version").Value != "Version 1.0")
            {
                loggingWriter.WriteLine("WARNING: File version is not 1.0.");
            }


            // The same instance is used again after the layer loop, so its document and root stay
            // shared across both phases.
            var layerIndependentParameterImporter = new LayerIndependentParameterImporter(newDocument, wps, loggingWriter);
            layerIndependentParameterImporter.SetHeadData();
            layerIndependentParameterImporter.SetWeldData();
            layerIndependentParameterImporter.SetRemark();
            layerIndependentParameterImporter.SetJointDrawing(filename);


            // Create layer and set layer distinct params
            var layerCount = int.Parse(wps.Element("Lagenanzahl").Value);
            // Layer numbers are 1-based, so a count of 3 passes 1, 2 and 3 to the importer, and a
            // count of 0 adds no layers.
            for (int i = 1; i <= layerCount; i++)
            {

                WpsDocumentLogic.AddNewLayer(newDocument, newDocument, null);


                // Last() is the layer AddNewLayer just appended, so each importer writes only into
                // its own new layer.
                var importer = new LayerDependentParameterImporter(newDocument.JointData.Layers.Last(), wps, loggingWriter, i);
                importer.SetWeldingPositions();
                importer.SetPassNumber();
                importer.SetLayerType();
                importer.SetWeavingType();
                importer.SetWeldingProcess();
                importer.ImportWeldingProcessParameters();
                // Runs after the process parameters of this layer have been imported, as the last
                // step for the layer.
                importer.CalculateHeatInput(newDocument);
            }


            // Called only after every layer has been added and its heat input calculated.
            layerIndependentParameterImporter.SetWeldDataHeatParameters();
            layerIndependentParameterImporter.SetHeatTreatment();


            loggingWriter.WriteLine("INFO: Footer data imported using default values.");


            loggingWriter.WriteLine("");
            loggingWriter.WriteLine("Import done. See log messages above.");
            
            // StreamWriter buffers its output, so without this flush the log lines could still sit
            // in the writer when the method returns.
            loggingWriter.Flush();
            return newDocument;
        }
    }
}
