/*
 * Holds the parameter group metadata from which StyleSettings.CreateNew builds its styles. Unlike
 * the other metadata holders here, it carries no Serializable attribute.
 */
using System.Collections.Generic;
using WPSMaker.Util;
namespace WPSMaker.Domain
{
    public class StyleSettingsMetadata
    {
        private List<ParameterGroupMetadata> _parameterGroupMetadatas;
        public StyleSettingsMetadata()
        {
            // Starts with an empty list, so CreateNew yields no styles until groups are added.
            _parameterGroupMetadatas = new List<ParameterGroupMetadata>();
        }
        public List<ParameterGroupMetadata> ParameterGroupMetadatas
        {
            get
            {
                return _parameterGroupMetadatas;
            }
            set
            {
                if (_parameterGroupMetadatas != value)
                {
                    _parameterGroupMetadatas = value;
                }
            }
        }
    }
}
