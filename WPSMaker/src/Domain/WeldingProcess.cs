using System;
using System.Collections.Generic;
using WPSMaker.Logic;
using WPSMaker.Util;
using System.Collections.ObjectModel;

namespace WPSMaker.Domain
{
    /// <summary>
    /// Formula strings meant to be matched against WeldingProcessMetadata.HeatInputFormula;
    /// matching is by exact text, so spacing and case must stay as written.
    /// </summary>
    public class HeatInputFormula
    {
        public const string KxUxIdVx1000 = "k*U*I/(v*1000)";
        public const string KxUxIxTdSx1000 = "k*U*I*t/(S*1000)";
    }


    /// <summary>
    /// Store the settings of the welding process defined in the WPS project.
    /// It contains all the settings data of the project that belongs to the
    /// welging process, and references (per Identifier and Name) to metadata
    /// associated with each setting that describes how the setting is rendered
    /// in the UI and the data type of the setting among other things.
    /// </summary>
    [Serializable]
    public class WeldingProcess
    {

        private ObservableCollection<ParameterGroup> _parameterGroups;
        public ObservableCollection<ParameterGroup> ParameterGroups
        {
            get { return _parameterGroups; }
            set
            {
                if (_parameterGroups != value)
                {
                    _parameterGroups = value;
                }
            }
        }

        private List<Parameter> _parameters;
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

        /// <summary>
        /// Serializable property for storing the selected parameter metadata ID
        /// This is referenced in Parameter instances
        /// </summary>
        [System.Xml.Serialization.XmlAttribute]
        public long ID
        {
            get;
            set;
        }

        /// <summary>
        /// This is a reference to the metadata for the composite
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public WeldingProcessMetadata Metadata
        {
            get;
            set;
        }



        public WeldingProcess()
        {
            _parameters = new List<Parameter>();
            _parameterGroups = new ObservableCollection<ParameterGroup>();
        }

        public WeldingProcess(WeldingProcess toCopy) : this()
        {
            // A null source gives an empty process with ID zero and no metadata.
            if (toCopy != null)
            {
                this.ID = toCopy.ID;
                // Metadata is shared, not cloned, since it is not serialized and is found again
                // through ID.
                this.Metadata = toCopy.Metadata;
                foreach (Parameter parameter in toCopy.Parameters)
                {
                    this.Parameters.Add(new Parameter(parameter));
                }
                foreach (ParameterGroup pg in toCopy.ParameterGroups)
                {
                    this.ParameterGroups.Add(new ParameterGroup(pg));
                }
            }
        }


        /// <summary>
        /// Recalculate and update the value of the "Heat Input" parameter
        /// based on the current data in the other parameters
        /// </summary>
        public void UpdateHeatInputCalculation(ThermalEfficiencySettings thermalEfficiencySettings)
        {
            // Expects a parameter named HeatInput among this process's own parameters; if none
            // exists, setting its value below throws.
            Parameter heatInputParameter = ModelTreeHelper.GetParameterForName("HeatInput", this.Parameters);

            // A null result means no range could be computed, and the field is then cleared
            // instead of keeping an old value.
            var heatInputCalc = WpsDocumentLogic.CalculateHeatInput(this, thermalEfficiencySettings);
            if (heatInputCalc != null)
            {
                // Written as "min - max" with up to three decimals, trailing zeros dropped.
                // Example: 1.2 and 1.25 become "1.2 - 1.25".
                heatInputParameter.Value = string.Format("{0:0.###} - {1:0.###}", heatInputCalc.Item1, heatInputCalc.Item2);
            }
            else
            {
                heatInputParameter.Value = "";
            }

        }

    }
}
