/*
 * Extends ParameterSetterX on a flat parameter list so that, after the base setter reports
 * success, the parameter's CustomLabel is reset to the factory default from its metadata.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.Logic.Import.Util
{
    class LabelResetingParameterSetterX : ParameterSetterX
    {
        public LabelResetingParameterSetterX(List<Parameter> parameters, XElement legacyXmlElement, StreamWriter logging, string areaName)
            : base(parameters, legacyXmlElement, logging, areaName)
        {
        }

        /// <summary>
        /// On a false base result the label stays as it was and false is returned.
        /// </summary>
        public override bool SetParameter(string parameterName, string legacyXmlElementName)
        {
            if (base.SetParameter(parameterName, legacyXmlElementName))
            {
                Parameter parameter = ModelTreeHelper.GetParameterForName(parameterName, parameters);
                parameter.CustomLabel = parameter.Metadata.FactoryDefaultCustomLabel;
                return true;
            }
            return false;
        }
    }
}
