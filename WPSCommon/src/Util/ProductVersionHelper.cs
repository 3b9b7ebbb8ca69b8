namespace WPSCommon.Util
{
    public static class ProductVersionHelper
    {
        /// <returns>The assembly version as string of the format "Major.Minor"</returns>
        public static string GetMajorMinor () {
            return AssemblyHelper.GetAssemblyVersion().ToString(2);
        }

        /// <returns>The assembly version as string of the format "Major.Minor.Build"</returns>
        public static string GetMajorMinorBuild () {
            return AssemblyHelper.GetAssemblyVersion().ToString(3);
        }

        /// <returns>The assembly version as string of the format "Major.Minor.Build.Revision"</returns>
        public static string GetMajorMinorBuildRevision () {
            return AssemblyHelper.GetAssemblyVersion().ToString(4);
        }

        /// <returns>The assembly version as string of the format "Major.Minor.0"</returns>
        public static string GetMajorMinorZero () {
            return AssemblyHelper.GetAssemblyVersion().ToString(2) + ".0";
        }

        /// <returns>The assembly version</returns>
        public static System.Version GetVersion () {
            return AssemblyHelper.GetAssemblyVersion ();
        }
    }
}
