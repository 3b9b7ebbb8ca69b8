/*
 * Serializable holder for the parameter metadata list of the foot data section.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Util;
namespace WPSMaker.Domain
{
	[System.Serializable()]
    public class FootDataMetadata
    {
		private List<ParameterMetadata> _parameterMetadatas;
        /// <summary>
        /// Starts with an empty list, so the property is not null after construction. The setter
        /// replaces the list only when given a different reference.
        /// </summary>
        public FootDataMetadata()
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
				if (_parameterMetadatas != value)
				{
					_parameterMetadatas = value;
				}
			}
		}
    }
}
