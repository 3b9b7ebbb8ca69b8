using System;

namespace WPSMaker.Domain
{
    /// <summary>
    /// This is a really simple reference type that only has two properties, id and name.
    /// </summary>
    [Serializable]
    public class ParameterGroupMetadataReference
    {
        /// <summary>
        /// References the unique ID for parameter metadata
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public long RefID { get; set; }

        private string _refName;
        /// <summary>
        /// Used for debugging and human-readable reference
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public string RefName
        {
            get { return _refName; }
            set
            {
                if (_refName != value)
                {
                    _refName = value;
                }
            }
        }

        /// <summary>
        /// Needed by XML deserialization, which requires a public parameterless constructor.
        /// </summary>
        public ParameterGroupMetadataReference()
        {
        }

        /// <summary>
        /// Stores only the ID and name, so the reference survives serialization while the full
        /// group metadata does not.
        /// </summary>
        public ParameterGroupMetadataReference(ParameterGroupMetadata pgm)
        {
            RefID = pgm.ID;
            RefName = pgm.Name;
        }
    }
}
