using System;
using System.Collections.Generic;
using System.Linq;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    /// <summary>
    /// The gas catalogue: the gas groups by symbol, and the gases, each in the group of its symbol.
    /// A group's process column lists the process numbers it is used for, "all" for every process,
    /// and "purging" when it serves as purging gas.
    /// </summary>
    public class GasManager
    {
        static GasManager _instance = null;
        public static GasManager Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new GasManager();
                return _instance;
            }
        }

        public IEnumerable<Gas> Gases { get; private set; }

        public IEnumerable<GasGroup> GasGroups { get; private set; }

        public void ReadGasFiles()
        {
            var gases = new List<Gas>();
            var gasGroups = new List<GasGroup>();
            Gases = gases;
            GasGroups = gasGroups;
            var files = CatalogueFiles.Read("Gases");

            // "#Reference;Symbol;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO[%];Prozesse"
            foreach (var row in files.Where(f => f.Item1.StartsWith("#Reference;Symbol;")).SelectMany(f => f.Item2).Where(r => r.Count == 10))
            {
                string[] processes = row[9].Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
                gasGroups.Add(new GasGroup
                    {
                        Symbol = row[1], CO2Rate = row[2], O2Rate = row[3], ArRate = row[4], HeRate = row[5], H2Rate = row[6], N2Rate = row[7], NORate = row[8],
                        AllProcesses = processes.Contains("all"),
                        IsPurgingGas = processes.Contains("purging"),
                        ProcessNumbers = processes.Where(p => p.All(char.IsDigit)).Select(int.Parse).ToArray()
                    });
            }

            // "Tradename;Manufacturer;Symbol;Reference;Designation;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO [%]"
            foreach (var row in files.Where(f => f.Item1.StartsWith("Tradename;Manufacturer;Symbol;")).SelectMany(f => f.Item2).Where(r => r.Count == 12))
            {
                var group = gasGroups.FirstOrDefault(g => g.Symbol == row[2]);
                if (group == null)
                {
                    // A gas of a symbol that has no group gets its own group, usable for every process.
                    group = new GasGroup { Symbol = row[2], AllProcesses = true, ProcessNumbers = new int[0] };
                    gasGroups.Add(group);
                }
                gases.Add(new Gas
                    {
                        TradeName = row[0], Manufacturer = row[1], GasGroup = group, Reference = row[3], Designation = row[4],
                        CO2Rate = row[5], O2Rate = row[6], ArRate = row[7], HeRate = row[8], H2Rate = row[9], N2Rate = row[10], NORate = row[11]
                    });
            }
        }
    }
}
