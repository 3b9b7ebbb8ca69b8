/*
 * Plain record of a gas: component rates kept as strings, maker and naming fields, and the gas
 * group it belongs to.
 */
using WPSMaker.Model;
using WPSMaker.Util;
namespace WPSMaker.Domain
{
    public class Gas
    {
        public string ArRate { get; set; }
        public string CO2Rate { get; set; }
        public string Designation { get; set; }
        public GasGroup GasGroup { get; set; }
        public string GasIdentifier
        {
            // Joins trade name, manufacturer, designation, reference and the group's symbol in
            // that order. GasGroup must be set before this is read, and null parts become empty
            // text between the spaces.
            get { return string.Format("{0} {1} {2} {3} {4}", TradeName, Manufacturer, Designation, Reference, GasGroup.Symbol); }
        }
        public string H2Rate { get; set; }
        public string HeRate { get; set; }
        public string Manufacturer { get; set; }
        public string N2Rate { get; set; }
        public string NORate { get; set; }
        public string O2Rate { get; set; }
        public string TradeName { get; set; }
        public string Reference { get; set; }
    }
}
