using System;

namespace WPSMaker.Util
{
    public static class StringFormatter
    {
        /// <summary>
        /// Replaces every placeholder (Item1) in the format by its value (Item2).
        /// Example: "%y-%n" with ("%y", 2026) and ("%n", 7) gives "2026-7".
        /// </summary>
        public static string Format(string format, params Tuple<string, object>[] placeholders)
        {
            string result = format ?? string.Empty;
            foreach (var placeholder in placeholders)
            {
                result = result.Replace(placeholder.Item1, Convert.ToString(placeholder.Item2));
            }
            return result;
        }
    }
}
