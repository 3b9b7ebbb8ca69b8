/*
 * Adds and removes passes on a document's JointData; a new pass gets one parameter for each entry
 * of the pass metadata and is appended to the end of Passes.
 */
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Model;
using WPSMaker.Util;

namespace WPSMaker.Logic
{
    public static class PassLogic
    {
        public static Pass AddNewPass(WpsDocument wpsDocument)
        {
            var pass = new Pass();
            MetadataManager.Instance.Data.PassMetadata.ParameterMetadatas.ForEach(e =>
                pass.Parameters.Add(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e)));
            wpsDocument.JointData.Passes.Add(pass);
            return pass;
        }

        public static void RemovePass(WpsDocument wpsDocument, Pass pass)
        {
            wpsDocument.JointData.Passes.Remove(pass);
        }
    }
}
