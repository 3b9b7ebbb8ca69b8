/*
 * Describes one welding process: its name, number, short name, a heat input formula text and the
 * metadata of its parameters and parameter groups. Groups are kept twice:
 * ParameterGroupMetadataReferences, holding only ID and name, is what XML serialization writes,
 * while ParameterGroupMetadatas is ignored by it and so comes back from deserialization as the
 * constructor's empty list. IDs come from a static counter of this type, and the ID setter pushes
 * that counter past any ID assigned, so IDs read from a file and IDs made later do not clash.
 */
using System;
using System.Collections.Generic;


namespace WPSMaker.Domain
{
    [Serializable]
    public class WeldingProcessMetadata
    {

        /// <summary>
        /// Separate from the counter in ParameterMetadata, so the two kinds of metadata are
        /// numbered independently.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        private static long uniqueId;



        /// <summary>
        /// Plain string, stored without any check against the HeatInputFormula constants.
        /// </summary>
        private string _heatInputFormula;
        [System.Xml.Serialization.XmlAttribute]
        public string HeatInputFormula
        {
            get { return _heatInputFormula; }
            set
            {
                if (_heatInputFormula != value)
                {
                    _heatInputFormula = value;
                }
            }
        }

        /// <summary>
        /// Serializable property for storing the selected parameter metadata ID
        /// This is referenced in Parameter instances
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public long ID
        {
            get { return _id; }
            // Example: with the counter at 3, assigning 10 moves it to 11, so the next new
            // instance gets 11; assigning 2 leaves it at 3.
            set
            {
                _id = value;
                if (value >= uniqueId)
                {
                    uniqueId = value + 1;
                }
            }
        }
        private long _id;

        private string _name;
        [System.Xml.Serialization.XmlAttribute]
        public string Name
        {
            get { return _name; }
            set
            {
                if (_name != value)
                {
                    _name = value;
                }
            }
        }

        private string _number;
        [System.Xml.Serialization.XmlAttribute]
        public string Number
        {
            get { return _number; }
            set
            {
                if (_number != value)
                {
                    _number = value;
                }
            }
        }

        private List<ParameterGroupMetadataReference> _parameterGroupMetadataReferences;
        public List<ParameterGroupMetadataReference> ParameterGroupMetadataReferences
        {
            get { return _parameterGroupMetadataReferences; }
            set
            {
                if (_parameterGroupMetadataReferences != value)
                {
                    _parameterGroupMetadataReferences = value;
                }
            }
        }


        private List<ParameterGroupMetadata> _parameterGroupMetadatas;
        [System.Xml.Serialization.XmlIgnore]
        public List<ParameterGroupMetadata> ParameterGroupMetadatas
        {
            get { return _parameterGroupMetadatas; }
            set
            {
                if (_parameterGroupMetadatas != value)
                {
                    _parameterGroupMetadatas = value;
                }
            }
        }

        /// <summary>
        /// Unlike the group metadata, this list has no XmlIgnore and is written out in full by XML
        /// serialization.
        /// </summary>
        private List<ParameterMetadata> _parameterMetadatas;
        public List<ParameterMetadata> ParameterMetadatas
        {
            get { return _parameterMetadatas; }
            set
            {
                if (_parameterMetadatas != value)
                {
                    _parameterMetadatas = value;
                }
            }
        }

        private string _shortName;
        [System.Xml.Serialization.XmlAttribute]
        public string ShortName
        {
            get { return _shortName; }
            set
            {
                if (_shortName != value)
                {
                    _shortName = value;
                }
            }
        }



        public WeldingProcessMetadata()
        {
            // Draws from its own static counter starting at zero; a loaded ID overwrites the new
            // one and moves the counter past it, so later IDs do not collide.
            ID = uniqueId++;
            // All three lists start empty rather than null until a setter replaces them.
            ParameterMetadatas = new List<ParameterMetadata>();
            ParameterGroupMetadataReferences = new List<ParameterGroupMetadataReference>();
            ParameterGroupMetadatas = new List<ParameterGroupMetadata>();
        }
    }
}
