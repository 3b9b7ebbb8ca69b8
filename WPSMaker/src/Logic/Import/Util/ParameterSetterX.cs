/*
 * Copies values from one legacy XML element into named parameters during import. Each field that
 * fails is logged, and the import goes on instead of stopping.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;
namespace WPSMaker.Logic.Import.Util
{
    internal class ParameterSetterX
    {
        protected List<Parameter> parameters = null;
        private string areaName = null;
        private XElement legacyXmlElement = null;
        private StreamWriter logging = null;
        public ParameterSetterX(List<Parameter> parameters, XElement legacyXmlElement, StreamWriter logging, string areaName)
        {
            this.parameters = parameters;
            this.legacyXmlElement = legacyXmlElement;
            this.logging = logging;
            this.areaName = areaName;
        }
        /// <summary>
        /// Virtual so derived setters can change how one field is read.
        /// </summary>
        public virtual bool SetParameter(string parameterName, string legacyXmlElementName)
        {
            try
            {
                // Finds the parameter by name and takes the text of the child element with the
                // given name. A missing child element makes Element return null, and the Value
                // read then throws.
                ParameterValueUtil.SetParameterValue(ModelTreeHelper.GetParameterForName(parameterName, parameters), legacyXmlElement.Element(legacyXmlElementName).Value, false);
                return true;
            }
            catch (Exception exception)
            {
                // Any exception is written to the log with the area and field name, and false is
                // returned. True means the value was set. The logging writer must not be null for
                // this path.
                logging.WriteLine("ERROR:   " + areaName + ", Field \"" + parameterName + "\": " + exception.Message);
            }
            return false;
        }
    }
}
