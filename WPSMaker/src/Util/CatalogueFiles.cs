using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using WPSCommon.Util;

namespace WPSMaker.Util
{
    /// <summary>
    /// Reads the CSV files of a catalogue (BaseMetals, FillerMetals, Gases): the installed files
    /// in Resources\[catalogue]\data, then the user's own user.csv, in the layouts the data editor
    /// writes. The header line names the layout.
    /// </summary>
    public static class CatalogueFiles
    {
        public static List<Tuple<string, List<List<string>>>> Read(string catalogue)
        {
            var files = new List<string>();
            string installedFolder = UserDataFolder.GetApplicationPath() + "Resources\\" + catalogue + "\\data";
            if (Directory.Exists(installedFolder))
            {
                files.AddRange(Directory.GetFiles(installedFolder, "*.csv").OrderBy(f => f));
            }
            files.Add(UserDataFolder.Get_2_0_0_Path() + @".\Resources\" + catalogue + @"\data\user.csv");

            var result = new List<Tuple<string, List<List<string>>>>();
            foreach (string file in files.Where(File.Exists))
            {
                string[] lines = File.ReadAllLines(file);
                if (lines.Length == 0)
                {
                    continue;
                }
                // Blank and comment lines carry no row.
                var rows = lines.Skip(1).Where(l => !CSVParsing.IsEmpty(l)).Select(CSVParsing.DecomposeLine).ToList();
                result.Add(Tuple.Create(lines[0], rows));
            }
            return result;
        }
    }
}
