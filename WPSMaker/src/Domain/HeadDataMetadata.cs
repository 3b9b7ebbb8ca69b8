/*
 * Holds the list of parameter metadata that describes the head data settings; the constructor
 * starts it empty so callers can add entries without a null check, while the setter accepts any
 * list, null included.
 */
using System;
using System.Collections.Generic;

namespace WPSMaker.Domain
{
    [Serializable]
    public class HeadDataMetadata
    {

        private List<ParameterMetadata> _parameterMetadatas;
        /// <summary>
        /// Stores the metadata for the settings in the head data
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



        public HeadDataMetadata()
        {
            _parameterMetadatas = new List<ParameterMetadata>();
        }

    }
}
