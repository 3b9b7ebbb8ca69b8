/*
 * Checks how the base metal, filler metal and gas managers merge shipped CSV catalogues with the
 * user's user.csv rows, and how the licence validator answers when no keys are given. The first
 * test writes the shipped data files and some user rows into place, has each manager read them
 * while they exist, and then compares names, groups and links in the merged result.
 */
using System.IO;
using System.Linq;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Model;
using Xunit;

namespace WPSMaker.Tests
{
    /// <summary>
    /// Tests in the Program collection do not run in parallel, so tests that change the same
    /// singleton managers and settings cannot get in each other's way.
    /// </summary>
    [Collection("Program")]
    public class CatalogueTests
    {
        /// <summary>
        /// The shipped catalogue is installed beside the program and the user's own rows go to
        /// user.csv, in the layouts the data editor writes; malformed rows are left out.
        /// </summary>
        [Fact]
        public void CataloguesReadInstalledAndUserRows()
        {
            string user = UserDataFolder.Get_2_0_0_Path() + @".\Resources\";
            using (var installed = new Installed())
            {
                foreach (string catalogue in new[] { "BaseMetals", "FillerMetals", "Gases" })
                {
                    foreach (string file in Directory.GetFiles(Path.Combine(ProgramFixture.Shipped, catalogue, "data"), "*.csv"))
                    {
                        // Each shipped CSV is copied into the same catalogue and data subfolders
                        // under the application path, where the managers look for it.
                        installed.Add(UserDataFolder.GetApplicationPath() + @"Resources\" + catalogue + @"\data\" + Path.GetFileName(file), File.ReadAllLines(file));
                    }
                }
                // Of the five rows after the header, only the first is expected to load. The blank
                // line and the line starting with # are skipped, x.1 has a group that is not a
                // number, and the last row has fewer cells than the header.
                installed.Add(user + @"BaseMetals\data\user.csv", "Group;Reference;Name;Number;Material",
                    "9.1;EN 10028-7;X2CrNi18-9;1.4307;Own steel", "", "#9.2;EN 1;Commented;;", "x.1;EN 1;Bad group;;", "1.1;EN 1;Short");
                installed.Add(user + @"FillerMetals\data\user.csv", "Manufacturer;Tradename;Reference;Name;Number;Material",
                    "Own Works;OW 1;ISO 14341-A;G 46 4 M21 4Si1;;Wire");
                // The first gas has symbol M12, which no shipped group has. The second has I1 and
                // joins the argon group, as checked at the end.
                installed.Add(user + @"Gases\data\user.csv", "Tradename;Manufacturer;Symbol;Reference;Designation;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO [%]",
                    "Own mix;Own Gas;M12;ISO 14175;Argon + 2 % CO2;2;;98;;;;", "Own argon;Own Gas;I1;ISO 14175;Argon;;;100;;;;");

                // Reading happens inside the using block, while the written files are still in
                // place.
                BaseMetalManager.Instance.ReadBaseMetalFiles();
                FillerMetalManager.Instance.ReadFillerMetalFiles();
                GasManager.Instance.ReadGasFiles();
            }

            BaseMetalManager metals = BaseMetalManager.Instance;
            Assert.Equal(new[] { "S235JR", "S355J2", "X5CrNi18-10", "X2CrNi18-9" }, metals.BaseMetals.Select(m => m.Name));
            Assert.Equal(new[] { 1, 8, 9 }, metals.BaseMetalGroups.Select(g => g.GroupID));
            Assert.Equal("Steels with ReH <= 275 N/mm2", metals.BaseMetals[0].BaseMetalGroup.Description);
            // The user row's group 9.1 gets the third top group as its father and has no
            // description.
            BaseMetalGroup own = metals.BaseMetals[3].BaseMetalGroup;
            Assert.Equal("9.1", own.FullGroupID);
            Assert.Same(metals.BaseMetalGroups[2], own.FatherGroup);
            Assert.Null(own.Description);

            // User rows follow the shipped ones, so the one user filler metal comes last.
            Assert.Equal(new[] { "SW 2", "SW 308", "SR 1", "OW 1" }, FillerMetalManager.Instance.FillerMetals.Select(f => f.TradeName));

            GasManager gases = GasManager.Instance;
            Assert.Equal(new[] { "I1", "M21", "C1", "N2", "M12" }, gases.GasGroups.Select(g => g.Symbol));
            GasGroup argon = gases.GasGroups.First();
            Assert.Equal(new[] { 131, 141, 15 }, argon.ProcessNumbers);
            Assert.True(argon.IsPurgingGas);
            Assert.False(argon.AllProcesses);
            // A gas whose symbol has no group gets one of its own, for every process.
            Assert.True(gases.GasGroups.Last().AllProcesses);
            Assert.Equal(new[] { "Argon 4.6", "Mix 18", "Nitrogen 5.0", "Own mix", "Own argon" }, gases.Gases.Select(g => g.TradeName));
            Assert.Same(argon, gases.Gases.Last().GasGroup);
        }

        /// <summary>Without keys the licence needs activation.</summary>
        [Fact]
        public void LicenceCheckRefuses()
        {
            var validator = new LicenseValidator();
            bool activation = false;
            string error = null;

            // With both keys empty, the validator returns false. Through its ref arguments it
            // reports that activation is needed and gives the localized activation message as the
            // error.
            Assert.False(validator.ValidateLicense("", "", "PC", ref activation, ref error));

            Assert.True(activation);
            Assert.Equal(UILocalizer.Instance.LocalizeWithUIPrefix("dlg.ld.ActivationRequired"), error);
        }
    }
}
