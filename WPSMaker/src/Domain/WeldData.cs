using System;
using System.Collections.Generic;
using WPSMaker.Model;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    /// <summary>
    /// Holds a weld's parameter list. CreateNew refills it from the weld data metadata that
    /// MetadataManager exposes.
    /// </summary>
    [Serializable]
    public class WeldData
    {
        public WeldData()
        {
            Parameters = new List<Parameter>();
        }

        private List<Parameter> _parameters;

        public List<Parameter> Parameters
        {
            get { return _parameters; }
            set
            {
                // The check compares references only, so assigning the same list does nothing.
                if (_parameters != value)
                {
                    _parameters = value;
                }
            }
        }

        public void CreateNew()
        {
            var wdmd = MetadataManager.Instance.Data.WeldDataMetadata;
            // Clearing first means repeated calls leave one parameter per metadata entry, in
            // metadata order, instead of appending duplicates.
            Parameters.Clear();
            wdmd.ParameterMetadatas.ForEach(e => 
                Parameters.Add(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
        }
    }
}
