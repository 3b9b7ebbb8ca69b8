/*
 * Holds the filler metal catalogue. ReadFillerMetalFiles builds it from every catalogue file whose
 * header equals the six-column layout and silently skips rows of any other length. FillerMetals
 * stays null until the first read.
 */
using System.Collections.Generic;
using System.Linq;
using WPSMaker.Util;

namespace WPSMaker.Domain
{
    /// <summary>
    /// The filler metal catalogue.
    /// </summary>
    public class FillerMetalManager
    {
        static FillerMetalManager _instance = null;
        public static FillerMetalManager Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new FillerMetalManager();
                return _instance;
            }
        }

        public List<FillerMetal> FillerMetals { get; private set; }

        public void ReadFillerMetalFiles()
        {
            // "Manufacturer;Tradename;Reference;Name;Number;Material"
            FillerMetals = CatalogueFiles.Read("FillerMetals")
                .Where(f => f.Item1 == "Manufacturer;Tradename;Reference;Name;Number;Material")
                .SelectMany(f => f.Item2).Where(r => r.Count == 6)
                .Select(r => new FillerMetal { Manufacturer = r[0], TradeName = r[1], Reference = r[2], Name = r[3], Number = r[4], Material = r[5] })
                .ToList();
        }
    }
}
