/*
 * Describes a gas group: its symbol, its component rate strings, a purging gas flag, the process
 * numbers it lists and an all-processes flag.
 */
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    public class GasGroup
    {
        public bool AllProcesses { get; set; }
        public string ArRate { get; set; }
        public string CO2Rate { get; set; }
        public string H2Rate { get; set; }
        public string HeRate { get; set; }
        public bool IsPurgingGas { get; set; }
        public string N2Rate { get; set; }
        public string NORate { get; set; }
        public string O2Rate { get; set; }
        /// <summary>
        /// Null until assigned, because nothing here initializes the array.
        /// </summary>
        public int[] ProcessNumbers { get; set; }
        public string Symbol { get; set; }
    }
}
