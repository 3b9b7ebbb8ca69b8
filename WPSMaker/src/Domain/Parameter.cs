using System;

using System.Collections.Generic;

using System.ComponentModel;



using System.Xml.Serialization;


using WPSMaker.Util;


namespace WPSMaker.Domain
{
    /// <summary>
    /// Represents a parameter with corresponding values. 
    /// The ID corresponds to the ID in ParameterMetadata.
    /// Metadata may not be null prior to any operation.
    /// When cloning the list of values is copied by value, 
    /// not by reference.
    /// </summary>
    [Serializable]
    public class Parameter
    {
        // --------------------------------------------------------------------
        public Parameter()
        {
            // avoid referencing virtual members within ctor.
            ResetValues();
        } // Parameter()


        // --------------------------------------------------------------------
        public Parameter(Parameter toCopy) : this()
        {
            // A null source yields an empty parameter with ID 0 instead of throwing.
            if (toCopy != null)
            {
                this.CustomLabel = toCopy.CustomLabel;
                this.Hidden = toCopy.Hidden;
                this.ID = toCopy.ID;
                this.Metadata = toCopy.Metadata;
                this.Unit = toCopy.Unit;
                // The source must already have Metadata set, because its Type chooses how the
                // values are copied; metadata itself is shared, not duplicated.
                this.Values = ParameterCopying.ParameterValuesCopier(toCopy.Values, toCopy.Metadata.Type);
            }
        } // Parameter()


        /// <summary>
        /// Occurs, when the value is changed in a way, that
        /// the windows GUI will not detect normally.
        /// So the GUI can explicitly handle such a case.
        /// </summary>
        public event EventHandler ValueExternallyChanged;
        
        private string _customLabel;
        
        /// <summary>
        /// Defines the text that replaces the default name of the parameter
        /// defined by the configuration.
        /// </summary>
        public string CustomLabel
        {
            get { return _customLabel; }
            set 
            { 
                // The equality guard has no side effect today, since no change event is raised
                // from this setter.
                if (_customLabel != value) 
                {
                    _customLabel = value;
                }
            }
        } // CustomLabel


        private bool _hidden;
        /// <summary>
        /// Indicates, that the parameter should not be shown to the user.
        /// Default value is false.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(false)]
        public bool Hidden
        {
            get { return _hidden; }
            set 
            { 
                if (_hidden != value) 
                {
                    _hidden = value;
                }
            }
        } // Hidden


        /// <summary>
        /// The id of the parameter. Refers to the parameter metadata.
        /// </summary>
        [XmlAttribute]
        public long ID { get; set; }


        /// <summary>
        /// Reference to the corresponding ParameterMetadata.
        /// </summary>
        [XmlIgnore]
        public ParameterMetadata Metadata { get; set; }

        
        /// <summary>
        /// Defines the name of the parameter as defined by the configuration.
        /// </summary>
        [XmlIgnore]
        public string NativeName
        {
            // Throws NullReferenceException until SetupMetadata has linked Metadata.
            get { return Metadata.Name; }
        } // NativeName

        
        private string _unit;
        /// <summary>
        /// Defines the unit of the parameters value(s).
        /// </summary>
        public string Unit
        { 
            get { return _unit; }
            set 
            { 
                if (_unit != value) 
                {
                    _unit = value;
                }
            }
        } // Unit


        /// <summary>
        /// Gets the first value of the parameter as string.
        /// </summary>
        [XmlIgnore]
        public string Value
        {
            get
            {
                return ParameterValueUtil.GetParameterValue(this, false);
            }
            set
            {
                // Comparing against the current string first means that setting an equal value
                // raises no ValueExternallyChanged event.
                if (this.Value != value)
                {
                    ParameterValueUtil.SetParameterValue(this, value, false);
                    RaiseValuesExternallyChanged();
                }
            }
        } // Value


        private List<Object> _values;

        /// <summary>
        /// The values of the parameter. Must match the type defined
        /// by the matching ParameterMetadata.
        /// </summary>
        [XmlElement(typeof(ImageHolder))]
        [XmlElement(typeof(String))]
        [XmlElement(typeof(double))]
        [XmlElement(typeof(int))]
        [XmlElement(typeof(DateTime))]
        [XmlElement(typeof(bool))]
        public List<Object> Values 
        {
            get { return _values; }
            set 
            {
                if (_values != value) 
                {
                    _values = value;
                }
            }
        } // Values


        public void RaiseValuesExternallyChanged()
        {
            if ( ValueExternallyChanged != null )
            {
                ValueExternallyChanged( this, EventArgs.Empty );
            }
        } // RaiseValueExternallyChanged


        /// <summary>
        /// Initializes the values of the parameter to an empty list.
        /// </summary>
        public void ResetValues()
        {
            _values = new List<object>();
        }


        /// <summary>
        /// Called by the XmlSerializer by naming convention; an empty list writes no Values
        /// elements at all.
        /// </summary>
        public bool ShouldSerializeValues()
        {
            // Relies on _values never being null; assigning null through the Values setter would
            // make serialization throw here.
            return _values.Count > 0;
        }


        /// <summary>
        /// Identifies wether the types match or not.
        /// </summary>
        /// <param name="parameterType">type to compare to.</param>
        /// <returns>true, if the types match.</returns>
        public bool TypeEquals(string parameterType)
        {
            // Comparison is ordinal and case-sensitive against the ParameterType constants.
            return Metadata.Type == parameterType;
        } // TypeEquals()
    } // public class Parameter


    // ========================================================================
    // ========================================================================
    // ========================================================================
    public class ParameterType 
    {
        public const string BOOLEAN = "Boolean";
        public const string DATE = "Date";
        public const string DOUBLE = "Double";
        public const string GAS = "Gas";

        /// <summary>
        /// Used image relative to the configuration folder of the application.
        /// </summary>
        public const string IMAGE = "Image";
        public const string INTEGER = "Integer";
        public const string METAL = "Metal";
        public const string POSITION = "Position";
        public const string STRING = "String";

        public const string TUNGSTEN_ELECTRODE = "TungstenElectrode";
    } // class ParameterType
} // namespace
