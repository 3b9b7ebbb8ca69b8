/*
 * Writes legacy dictionary values into the parameters of one named parameter group, one field per
 * SetParameter call. Errors are logged under an area label instead of thrown.
 */
using System;
using System.Collections.Generic;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util {
    public class ParameterGroupParameterSetter

    {
        protected string parameterGroupName;

        protected IEnumerable<ParameterGroup> parameterGroups;

        private string areaName;

        private Dictionary<string, string> legacyParameters;

        private System.IO.StreamWriter logging;

        public ParameterGroupParameterSetter(List<ParameterGroup> parameterGroups, string parameterGroupName, Dictionary<string, string> legacyParameters, System.IO.StreamWriter logging, string areaName) {
            this.parameterGroups = parameterGroups;
            this.parameterGroupName = parameterGroupName;
            this.legacyParameters = legacyParameters;
            this.logging = logging;
            this.areaName = areaName;
        }

        /// <summary>
        /// Looks up the group by name, then the parameter by name, then the dictionary value. Any
        /// exception among these steps, such as a missing group, parameter or key, is logged with
        /// the area and field name and turns into a false result. The method is virtual, so a
        /// subclass can replace this per-field behaviour.
        /// </summary>
        public virtual bool SetParameter(string parameterName, string legacyXmlElementName) {
            try
            {
                Parameter parameter = ModelTreeHelper.GetParameterForName(
                                    parameterName,
                                    ModelTreeHelper.GetParameterGroupByName(parameterGroupName, parameterGroups).Parameters
                                );

                ParameterValueUtil.SetParameterValue(parameter, legacyParameters[legacyXmlElementName], false);
                return true;
            }
            catch (Exception ex) {
                logging.WriteLine("ERROR:   " + areaName + ", Field \"" + parameterName + "\": " + ex.Message);
            }
            return false;
        }
    }
}
