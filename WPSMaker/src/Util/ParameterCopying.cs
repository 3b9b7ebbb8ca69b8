using System.Collections.Generic;
using WPSMaker.Domain;

namespace WPSMaker.Util
{
    public static class ParameterCopying
    {
        /// <summary>
        /// Copies a list of parameter values by value: images are duplicated, the other value
        /// types (string, double, int, DateTime, bool) are immutable and copied as they are.
        /// </summary>
        public static List<object> ParameterValuesCopier(List<object> values, string type)
        {
            var copy = new List<object>();
            if (values == null)
            {
                return copy;
            }

            foreach (var value in values)
            {
                var image = value as ImageHolder;
                if (type == ParameterType.IMAGE && image != null)
                {
                    copy.Add(new ImageHolder(image.Image == null ? null : new System.Drawing.Bitmap(image.Image)));
                }
                else
                {
                    copy.Add(value);
                }
            }
            return copy;
        }
    }
}
