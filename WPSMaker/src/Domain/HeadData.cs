/*
 * Holds a document's header parameters and its logo. CreateNew rebuilds the parameter list from
 * the head metadata in MetadataManager. SetDefaultValues then writes a new document number into
 * the parameter named WPSNumber, so it needs a list that already holds that parameter.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using WPSMaker.Util;
using System.Xml.Serialization;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class HeadData
    {
        private List<Parameter> _parameters;
        public HeadData()
        {
            Parameters = new List<Parameter>();
            // Only this relative path is written to XML, because XmlSerializer skips LogoBitmap.
            LogoUri = "media/logo.png";
        }
        [XmlIgnore]
        public System.Drawing.Bitmap LogoBitmap { get; set; }
        public string LogoUri { get; set; }
        public List<Parameter> Parameters
        {
            get
            {
                return _parameters;
            }
            set
            {
                if (_parameters != value)
                {
                    _parameters = value;
                }
            }
        }
        public void CreateNew()
        {
            var metadata = Model.MetadataManager.Instance.Data.HeadDataMetadata;
            // Clears the existing list instead of replacing it, so code holding the list sees the
            // new entries. One parameter is added per metadata entry, in metadata order.
            Parameters.Clear();
            metadata.ParameterMetadatas.ForEach(e => Parameters.Add(Util.ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
        }

        /// <summary>
        /// Sets the default values for the HeadMetadata. At the moment, WPS numbers are determined (version 4.2.0).
        /// </summary>
        public void SetDefaultValues()
        {
            WPSMaker.Logic.WpsDocumentLogic.SetNewDocumentNumber(WPSMaker.Util.ModelTreeHelper.FindParameterForName("WPSNumber", Parameters));
        }
    }
}
