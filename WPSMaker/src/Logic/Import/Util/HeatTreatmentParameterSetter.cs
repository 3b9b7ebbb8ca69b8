/*
 * Copies heat-treatment values from a dictionary of legacy fields into the matching parameters of
 * an imported WPS document, optionally also taking each parameter's unit from a second legacy
 * field, and logs failures instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.IO;
using WPSMaker.Domain;

namespace WPSMaker.Logic.Import.Util
{
    public class HeatTreatmentParameterSetter
    {
        private WpsDocument importedWpsDocument;
        private StreamWriter logging;
        private Dictionary<string, string> waermebehandlungLegacyParameters;

        public HeatTreatmentParameterSetter(WpsDocument importedWpsDocument, Dictionary<string, string> waermebehandlungLegacyParameters, StreamWriter logging)
        {
            this.importedWpsDocument = importedWpsDocument;
            this.waermebehandlungLegacyParameters = waermebehandlungLegacyParameters;
            this.logging = logging;
        }

        /// <summary>
        /// Returns true only if the lookup, the value assignment and the optional unit assignment
        /// all succeed; any exception, such as a missing dictionary key, is logged with
        /// parameterName and reported as false. The value is set before the unit key is read, so a
        /// missing unit key still leaves the new value in place.
        /// </summary>
        public bool SetParameter(string parameterName, string legacyParameterName, string legacyUnitElementName = null)
        {
            try
            {
                Parameter parameter = WPSMaker.Util.ModelTreeHelper.GetParameterForName(parameterName, importedWpsDocument.HeatTreatmentData.Parameters);
                WPSMaker.Util.ParameterValueUtil.SetParameterValue(parameter, waermebehandlungLegacyParameters[legacyParameterName], false);
                if (legacyUnitElementName != null)
                {
                    parameter.Unit = waermebehandlungLegacyParameters[legacyUnitElementName];
                }
                return true;
            }
            catch (Exception ex)
            {
                logging.WriteLine("ERROR:   Heattreatment, Field \"" + parameterName + "\": " + ex.Message);
                return false;
            }
        }
    }
}
