using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Model;
using WPSMaker.Util;
using Xunit;

namespace WPSMaker.Tests
{
    /// <summary>
    /// The program's singletons (metadata, user settings, catalogues) are shared, so every test
    /// that uses them runs in this one collection, on the shipped metadata and user settings. The
    /// tests run in the test host's own app domain (xunit.runner.json): UserSettings takes its
    /// version from Assembly.GetEntryAssembly(), which is null in an app domain xunit makes.
    /// </summary>
    [CollectionDefinition("Program")]
    public class ProgramCollection : ICollectionFixture<ProgramFixture>
    {
    }

    public class ProgramFixture
    {
        public static readonly string Shipped = Path.Combine(Path.GetDirectoryName(typeof(ProgramFixture).Assembly.Location), "Resources");

        public ProgramFixture()
        {
            // Numbers and dates are written with the thread culture; the tests expect "1.5".
            CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture;
            MetadataManager.Instance.Load(Path.Combine(Shipped, "metadata.xml"));
            UserSettingsManager.Instance.Load(Path.Combine(Shipped, "user_settings.xml"));
        }

        public static Parameter P(string name, IEnumerable<Parameter> parameters)
        {
            return ModelTreeHelper.GetParameterForName(name, parameters);
        }

        public static List<Parameter> G(WeldingProcess process, string group, int index = 0)
        {
            return ModelTreeHelper.GetAllParameterGroupsByName(group, process.ParameterGroups)[index].Parameters;
        }

        public static string TempFile(string extension)
        {
            return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + extension);
        }
    }

    /// <summary>
    /// Puts files where the program reads them and, when disposed, restores what was there.
    /// </summary>
    public sealed class Installed : IDisposable
    {
        private readonly List<Tuple<string, byte[]>> files = new List<Tuple<string, byte[]>>();
        private readonly List<string> createdFolders = new List<string>();

        public void Add(string path, params string[] lines)
        {
            File.WriteAllLines(Keep(path), lines);
        }

        /// <summary>
        /// Records the file at the program's path (or its absence) and makes the folders it needs;
        /// returns the path with this system's separators.
        /// </summary>
        public string Keep(string programPath)
        {
            string path = Path.GetFullPath(programPath.Replace('\\', Path.DirectorySeparatorChar));
            string folder = Path.GetDirectoryName(path);
            var missing = new List<string>();
            for (string f = folder; f != null && !Directory.Exists(f); f = Path.GetDirectoryName(f))
            {
                missing.Add(f);
            }
            createdFolders.AddRange(missing);
            Directory.CreateDirectory(folder);
            files.Add(Tuple.Create(path, File.Exists(path) ? File.ReadAllBytes(path) : null));
            return path;
        }

        public void Dispose()
        {
            foreach (var file in Enumerable.Reverse(files))
            {
                if (file.Item2 == null) File.Delete(file.Item1);
                else File.WriteAllBytes(file.Item1, file.Item2);
            }
            foreach (string folder in createdFolders.OrderByDescending(f => f.Length).Where(f => !Directory.EnumerateFileSystemEntries(f).Any()))
            {
                Directory.Delete(folder);
            }
        }
    }
}
