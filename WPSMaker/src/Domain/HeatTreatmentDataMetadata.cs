/*
 * Serializable holder for the parameter metadata list of the heat treatment section, created empty
 * on construction.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Util;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class HeatTreatmentDataMetadata
    {
        private List<ParameterMetadata> _parameterMetadatas;
        public HeatTreatmentDataMetadata()
        {
            _parameterMetadatas = new List<ParameterMetadata>();
        }
        public List<ParameterMetadata> ParameterMetadatas
        {
            get
            {
                return _parameterMetadatas;
            }
            set
            {
                // Assigns only when given a different list reference. Null is accepted and leaves
                // the property null.
                if (_parameterMetadatas != value)
                {
                    _parameterMetadatas = value;
                }
            }
        }
    }
}
