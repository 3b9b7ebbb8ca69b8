/*
 * Wraps the list of parameter metadata that describes layer settings; the constructor starts it as
 * an empty list, and the setter replaces it outright, null included, without raising any
 * notification.
 */
using System;
using System.Collections.Generic;

namespace WPSMaker.Domain
{
    [Serializable]
    public class LayerMetadata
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


        public LayerMetadata()
        {
            _parameterMetadatas = new List<ParameterMetadata>();
        }

    }
}
