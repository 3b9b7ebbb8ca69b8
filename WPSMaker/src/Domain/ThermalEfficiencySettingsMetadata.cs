/*
 * Serializable holder for the parameter metadata that ThermalEfficiencySettings.CreateNew turns
 * into parameters.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Util;
namespace WPSMaker.Domain
{
	[Serializable()]
	public class ThermalEfficiencySettingsMetadata
	{
		private List<ParameterMetadata> _parameterMetadatas;
		public ThermalEfficiencySettingsMetadata()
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
              				// Replaces the list only when given a different reference.
              				if (_parameterMetadatas != value)
				{
				_parameterMetadatas = value;
				}
			}
		}
	}
}
