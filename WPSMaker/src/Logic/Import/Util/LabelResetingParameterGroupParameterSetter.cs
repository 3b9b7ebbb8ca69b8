/*
 * Extends the group-based parameter setter so that each successful import also resets the
 * parameter's CustomLabel to the FactoryDefaultCustomLabel from its metadata.
 */
using System.Collections.Generic;
using System.IO;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util
{
    public class LabelResetingParameterGroupParameterSetter : ParameterGroupParameterSetter
    {
        public LabelResetingParameterGroupParameterSetter(List<ParameterGroup> parameterGroups, string parameterGroupName, Dictionary<string, string> legacyParameters,
            StreamWriter logging, string areaName)
            : base(parameterGroups, parameterGroupName, legacyParameters, logging, areaName)
        {
        }

        /// <summary>
        /// The label changes only when the base call returns true; the group and parameter are then
        /// looked up again by name in the same parameterGroups list, and a false result is passed
        /// through with the label untouched.
        /// </summary>
        public override bool SetParameter(string parameterName, string legacyXmlElementName)
        {
            if (base.SetParameter(parameterName, legacyXmlElementName))
            {
                ParameterGroup parameterGroup = ModelTreeHelper.GetParameterGroupByName(parameterGroupName, parameterGroups);
                Parameter parameter = ModelTreeHelper.GetParameterForName(parameterName, parameterGroup.Parameters);
                parameter.CustomLabel = parameter.Metadata.FactoryDefaultCustomLabel;
                return true;
            }
            return false;
        }
    }
}
