/*
 * Plain record of a filler metal. Its identifier joins manufacturer, trade name, reference, name
 * and number with single spaces.
 */
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    public class FillerMetal
    {
        /// <summary>
        /// Null parts format as empty text, which leaves their spaces in place.
        /// </summary>
        public string FillerMetalIdentifier
        {
            get { return string.Format("{0} {1} {2} {3} {4}", Manufacturer, TradeName, Reference, Name, Number); }
        }
        public string Manufacturer { get; set; }
        public string Material { get; set; }
        public string Name { get; set; }
        public string Number { get; set; }
        public string Reference { get; set; }
        public string TradeName { get; set; }
    }
}
