using System;
using System.Collections.Generic;
using System.Linq;


namespace WPSMaker.Domain
{
    [Serializable]
    public class ParameterMetadata
    {
#region Constants

        /// <summary>
        /// Kept separate from the counters in the other metadata classes, so a parameter and a
        /// group may share the same numeric ID.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        private static long uniqueId;

#endregion //Constants



#region Public properties

        private bool _customLabelEditable;
        /// <summary>
        /// Indicates if customLabelEditable
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool CustomLabelEditable
        {
            get { return _customLabelEditable; }
            set
            {
                if (_customLabelEditable != value)
                {
                    _customLabelEditable = value;
                }
            }
        }

        private bool _defaultCustomLabelEditable;
        /// <summary>
        /// Indicates if defaultCustomLabelEditable
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool DefaultCustomLabelEditable
        {
            get { return _defaultCustomLabelEditable; }
            set
            {
                if (_defaultCustomLabelEditable != value)
                {
                    _defaultCustomLabelEditable = value;
                }
            }
        }

        private string _defaultCustomLabel;
        /// <summary>
        /// Indicates the Default custom name of the label for this parameter in the project
        /// </summary>
        public string DefaultCustomLabel
        {
            get { return _defaultCustomLabel; }
            set
            {
                if (_defaultCustomLabel != value)
                {
                    _defaultCustomLabel = value;
                }
            }
        }

        private string _defaultUnit;
        /// <summary>
        /// Default Unit
        /// </summary>
        public string DefaultUnit
        {
            get { return _defaultUnit; }
            set
            {
                if (_defaultUnit != value)
                {
                    _defaultUnit = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets DefaultValue
        /// </summary>
        private List<object> _defaultValues;
        public List<object> DefaultValues
        {
            get { return _defaultValues; }
            set
            {
                if (_defaultValues != value)
                {
                    _defaultValues = value;
                }
            }
        }

        private bool _defaultValuesEditable;
        /// <summary>
        /// Indicates if defaults values are editable  i.e. if the custom value(s) should be saved as defaults
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool DefaultValuesEditable
        {
            get { return _defaultValuesEditable; }
            set
            {
                if (_defaultValuesEditable != value)
                {
                    _defaultValuesEditable = value;
                }
            }
        }

        private string _factoryDefaultCustomLabel;
        /// <summary>
        /// The factory default custom name of the label for this parameter
        /// </summary>
        public string FactoryDefaultCustomLabel
        {
            get { return _factoryDefaultCustomLabel; }
            set
            {
                if (_factoryDefaultCustomLabel != value)
                {
                    _factoryDefaultCustomLabel = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets DefaultValue
        /// </summary>
        private List<object> _factoryDefaultValues;
        public List<object> FactoryDefaultValues
        {
            get { return _factoryDefaultValues; }
            set
            {
                if (_factoryDefaultValues != value)
                {
                    _factoryDefaultValues = value;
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

        private bool _interval;
        /// <summary>
        /// Defines whether value should be interval by two points
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool Interval
        {
            get { return _interval; }
            set
            {
                if (_interval != value)
                {
                    _interval = value;
                }
            }
        }

        private bool _multipleSelection;
        /// <summary>
        /// Indicates if multiple unit selections are allowed
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool MultipleSelection
        {
            get { return _multipleSelection; }
            set
            {
                if (_multipleSelection != value)
                {
                    _multipleSelection = value;
                }
            }
        }

        /// <summary>
        /// Internal name (i.e. ignoring culture) for the parameter metadata (i.e. 
        /// how the parameter is referenced programmatically)
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public string Name
        {
            get;
            set;
        }

        private bool _readOnly;
        /// <summary>
        /// Indicates if readonly; when true, user input is prevented, and defaults are used
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool ReadOnly
        {
            get { return _readOnly; }
            set
            {
                if (_readOnly != value)
                {
                    _readOnly = value;
                }
            }
        }

        private object _tag;
        /// <summary>
        /// Unserializable user data
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public object Tag
        {
            get { return _tag; }
            set
            {
                if (_tag != value)
                {
                    _tag = value;
                }
            }
        }

        private string _type;
        /// <summary>
        /// Storage (.NET) type of the parameter metadata; should be compatible with the Parameter.Value type member
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public string Type
        {
            get { return _type; }
            set
            {
                if (_type != value)
                {
                    _type = value;
                }
            }
        }

        private bool _unitCustomizable;
        /// <summary>
        /// Indicates whether custom unit are allowed
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool UnitCustomizable
        {
            get { return _unitCustomizable; }
            set
            {
                if (_unitCustomizable != value)
                {
                    _unitCustomizable = value;
                }
            }
        }


        /// <summary>
        /// Gets or sets UnitPresent
        /// </summary>
        private List<string> _unitPresents;
        public List<string> UnitPresents
        {
            get { return _unitPresents; }
            set
            {
                if (_unitPresents != value)
                {
                    _unitPresents = value;
                }
            }
        }

        private bool _valueCustomizable;
        /// <summary>
        /// Indicates whether custom values are allowed
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool ValueCustomizable
        {
            get { return _valueCustomizable; }
            set
            {
                if (_valueCustomizable != value)
                {
                    _valueCustomizable = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets ValuePresent
        /// </summary>
        private List<object> _valuePresents;
        public List<object> ValuePresents
        {
            get { return _valuePresents; }
            set
            {
                if (_valuePresents != value)
                {
                    _valuePresents = value;
                }
            }
        }

#endregion //Public Properties



        public ParameterMetadata()
        {
            // IDs come from one static counter shared by all parameter metadata; values read from
            // XML replace them and move the counter past them, so later IDs do not collide.
            ID = uniqueId++;
            // All four lists start empty, never null, so callers can add to them directly; the
            // ShouldSerialize methods below still guard against null because a setter can put it
            // there.
            DefaultValues = new List<object>();
            FactoryDefaultValues = new List<object>();
            ValuePresents = new List<object>();
            UnitPresents = new List<string>();
            
        }

        #region Serialization flags

        /// <summary>
        /// The XML serializer calls this by naming rule; returning false for a null or empty list
        /// leaves the element out of the output entirely.
        /// </summary>
        public bool ShouldSerializeDefaultValues()
        {
            // Null and empty are treated alike, so an empty list written out reads back as the
            // empty list made by the constructor.
            if (_defaultValues == null
                || System.Linq.Enumerable.Count(_defaultValues) == 0)
            {
                return false;
            }
            else
            {
                return true;
            }

        }

        public bool ShouldSerializeFactoryDefaultValues()
        {
            if (_factoryDefaultValues == null
                || System.Linq.Enumerable.Count(_factoryDefaultValues) == 0)
            {
                return false;
            }
            else
            {
                return true;
            }

        }

        /// <summary>
        /// Same rule as the other lists: no element is written when there are no unit presets.
        /// </summary>
        public bool ShouldSerializeUnitPresents()
        {
            if(_unitPresents == null
                || _unitPresents.Count == 0)
            {
                return false;
            }
            else
            {
                return true;
            }
            
        }

                  public bool ShouldSerializeValuePresents()
        {
            if (_valuePresents == null
                || System.Linq.Enumerable.Count(_valuePresents) == 0)
            {
                 return false;
            }
            else
            {
                 return true;
            }

        }
#endregion //Serialization flags


    }
}
