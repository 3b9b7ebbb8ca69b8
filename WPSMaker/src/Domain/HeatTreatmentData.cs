/*
 * Keeps the heat treatment section's parameter list. CreateNew rebuilds it from the heat treatment
 * metadata in MetadataManager, one parameter for each metadata entry.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Model;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    [Serializable]
    public class HeatTreatmentData
    {
        private List<Parameter> _parameters;

        public HeatTreatmentData()
        {
            Parameters = new List<Parameter>();
        }

        public List<Parameter> Parameters
        {
            get { return _parameters; }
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
            HeatTreatmentDataMetadata metadata = MetadataManager.Instance.Data.HeatTreatmentMetadata;
            
            // Clearing first keeps a repeated CreateNew from appending duplicates; callers that
            // hold this list see it refilled.
            Parameters.Clear();
            metadata.ParameterMetadatas.ForEach(e => Parameters.Add(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
        }
    }
}
