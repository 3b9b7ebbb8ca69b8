/*
 * Process-wide record of localization lookups: Failed and Success collect keys into two static
 * sets, storing each key only once. GetFailures hands out the failure set, and GetOrphans lists
 * the dictionary keys never recorded as successful.
 */
using System.Collections.Generic;
using System.Linq;

namespace WPSCommon.Util.Localization
{
    internal static class Statistic
    {
        private static ISet<string> lookupFailures = new HashSet<string>();
        private static ISet<string> successfulLookups = new HashSet<string>();

        public static void Failed(string s)
        {
            lookupFailures.Add(s);
        }

        public static IEnumerable<string> GetFailures()
        {
            // The live set is returned, so callers see keys added later.
            return lookupFailures;
        }

        public static IEnumerable<string> GetOrphans(SortedDictionary<string, string> dictionary)
        {
            // Except runs lazily, so the result reflects successful lookups recorded up to the
            // moment it is enumerated.
            return dictionary.Keys.ToList().Except(successfulLookups);
        }

        public static void Success(string s)
        {
            successfulLookups.Add(s);
        }
    }
}
