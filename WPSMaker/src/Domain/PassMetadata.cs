/*
 * Keeps the parameter metadata that describes pass settings in a list the constructor creates
 * empty; the setter stores whatever list it gets, null included, with no copying or notification.
 */
using System;
using System.Collections.Generic;

namespace WPSMaker.Domain
{
    [Serializable]
    public class PassMetadata
    {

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


        public PassMetadata()
        {
            _parameterMetadatas = new List<ParameterMetadata>();
        }
        
    }
}
