/*
 * Carries the parameter metadata for the weld data settings, in a list the constructor creates
 * empty so items can be added at once; assigning the property stores the given list reference as
 * is, null included.
 */
using System;
using System.Collections.Generic;

namespace WPSMaker.Domain
{
    [Serializable]
    public class WeldDataMetadata
    {

        private List<ParameterMetadata> _parameterMetadatas;
        /// <summary>
        /// Stores the metadata for the settings in the weld data
        /// </summary>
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



        public WeldDataMetadata()
        {
            _parameterMetadatas = new List<ParameterMetadata>();
        }

    }
}
