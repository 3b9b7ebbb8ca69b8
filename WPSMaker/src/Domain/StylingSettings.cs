/*
 * Styling options, with dimensioning text at font size 8 by default.
 */
namespace WPSMaker.Domain
{
    public class StylingSettings
    {
        public StylingSettings()
        {
            DimensioningFontSize = 8;
        }
        public double DimensioningFontSize { get; set; }
    }
}
