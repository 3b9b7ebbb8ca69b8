/*
 * Reads descriptive data from the assembly that started the process: its company name, its product
 * name and its version. Both name lookups take the first matching attribute and fall back to the
 * executable's file name without extension when the attribute is missing or its value is empty.
 */
using System.IO;
using System.Reflection;

namespace WPSCommon.Util
{
    public static class AssemblyHelper
    {
        /*********************************************/

        public static string GetAssemblyCompanyName ()
        {
            // GetEntryAssembly returns the process's starting executable, not this library, so the
            // values come from the application that hosts it.
            object[] attributes = Assembly.GetEntryAssembly ().GetCustomAttributes ( typeof ( AssemblyCompanyAttribute ), false );

            if ( attributes.Length > 0 )
            {
                var companyAttribute = ( AssemblyCompanyAttribute ) attributes [ 0 ];
                if ( !string.IsNullOrEmpty ( companyAttribute.Company ) )
                {
                    return companyAttribute.Company;
                }
            }

            return Path.GetFileNameWithoutExtension ( Assembly.GetEntryAssembly ().CodeBase );
        }

        /*********************************************/

        public static string GetAssemblyProductName ()
        {
            object[] attributes = Assembly.GetEntryAssembly ().GetCustomAttributes ( typeof ( AssemblyProductAttribute ), false );

            if ( attributes.Length > 0 )
            {
                var productAttribute = ( AssemblyProductAttribute ) attributes [ 0 ];
                if ( !string.IsNullOrEmpty ( productAttribute.Product ) )
                {
                    return productAttribute.Product;
                }
            }

            return Path.GetFileNameWithoutExtension ( Assembly.GetEntryAssembly ().CodeBase );
        }

        /*********************************************/

        public static System.Version GetAssemblyVersion ()
        {
            // The full four-part version; ProductVersionHelper cuts it down to two, three or four
            // parts.
            return Assembly.GetEntryAssembly ().GetName ().Version;
        }
    }
}
