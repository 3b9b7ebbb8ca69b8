/*
 * Holds one shared Metadata object, which Create fills from the generator and Load fills from an
 * XML file. Save writes it back to XML.
 */
using System;

using WPSMaker.Util;

namespace WPSMaker.Model
{
    public class MetadataManager
    {
        static MetadataManager _instance = null;
        public static MetadataManager Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new MetadataManager();
                return MetadataManager._instance;
            }
        }

        public Metadata Data
        {
            get;
            private set;
        }

        public void Create()
        {
            this.Data = MetadataGenerator.CreateNewInstance();
        }

        public void Load(string filename)
        {
            this.Data = WPSCommon.Util.Serializing.Serializing.XmlDesearialize<Metadata>(filename);
            // Links the objects inside the freshly deserialized data before any caller reads Data.
            this.Data.ConnectReferences();
        }

        public void Save(string filename)
        {
            try
            {
                WPSCommon.Util.Serializing.Serializing.XmlSerialize<Metadata>(filename, Data);
            }
            catch (Exception ex)
            {
                WPSCommon.Util.ErrorHandling.DisplayErrorMessage("Sorry, the configuration file could not be saved.", ex, false);
                // The user has already seen the message, and the throw still lets the caller know
                // the save failed; the caught exception is not passed on.
                throw new FileException();
            }
        }

    }

}
