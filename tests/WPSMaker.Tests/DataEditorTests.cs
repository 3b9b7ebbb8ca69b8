/*
 * Tests the CSV line helpers and the data editor's list view models. These models turn decomposed
 * CSV rows into row view models, track edits through IsDirty and hand rows back from Save. Each
 * table type is loaded, changed and saved, and the saved cells are composed back into a line to
 * compare with the input.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSCommon.DataEditor.ViewModel;
using WPSCommon.DataEditor.ViewModel.DataRow;
using WPSCommon.Util;
using Xunit;

namespace WPSMaker.Tests
{
    public class DataEditorTests
    {
        [Fact]
        public void CsvLinesSplitAndJoin()
        {
            // Spaces around a quoted cell are dropped, doubled quotes inside quotes become one
            // quote, and the trailing semicolon yields a last, empty cell.
            Assert.Equal(new[] { "a", "b;c", "say \"hi\"", "" }, CSVParsing.DecomposeLine("a; \"b;c\" ;\"say \"\"hi\"\"\";"));
            Assert.True(CSVParsing.IsEmpty("#Reference;Symbol"));
            Assert.True(CSVParsing.IsEmpty("   "));
            // Cells holding a semicolon or a quote are quoted. So is a cell starting with #, since
            // a line starting with # counts as empty, as IsEmpty shows above.
            Assert.Equal("a;\"b;c\";\"#1\";\"say \"\"hi\"\"\"", CSVParsing.ComposeLine(new List<string> { "a", "b;c", "#1", "say \"hi\"" }));
            // A blank first cell keeps its column.
            Assert.Equal(";x;", CSVParsing.ComposeLine(new List<string> { "", "x", "" }));
        }

        /// <summary>
        /// One sample line per list view model type. Each must compose back to exactly the same
        /// text, so quoting and empty cells are written as ComposeLine writes them.
        /// </summary>
        public static IEnumerable<object[]> Tables()
        {
            yield return new object[] { typeof(BaseMetalListVM), "1.1;EN 10025;S235JR;1.0038;steel" };
            yield return new object[] { typeof(BaseMetalDataListVM), "1.1;\"Steels; low strength\"" };
            yield return new object[] { typeof(FillerMetalListVM), ";Brand;ISO 14341;G3Si1;1.5125;wire" };
            yield return new object[] { typeof(GasListVM), "Mix;Maker;M21;ISO 14175;Ar+18CO2;18;;82;;;;" };
            yield return new object[] { typeof(GasDataListVM), "ISO 14175;M21;18;;82;;;;;135 136" };
        }

        /// <summary>
        /// The rows go through the list view model and come back as DataVM loads and saves them.
        /// </summary>
        [Theory]
        [MemberData(nameof(Tables))]
        public void TableRoundTrip(Type listType, string line)
        {
            var rows = new List<List<string>> { CSVParsing.DecomposeLine(line), CSVParsing.DecomposeLine(line) };
            // The view model is built by reflection through its constructor that takes the rows,
            // and loading alone must leave it not dirty.
            var list = (BaseListVM)Activator.CreateInstance(listType, rows);
            Assert.Equal(2, list.List.Count);
            Assert.False(list.IsDirty);

            // Index 5 is past both rows, yet the test expects one row to be removed.
            list.RemoveRow(5);
            Assert.Single(list.List);
            List<List<string>> saved = list.Save();
            // The saved cells must compose back to the exact input line, so no cell may be
            // reordered, trimmed or quoted differently.
            Assert.Equal(line, CSVParsing.ComposeLine(saved[0]));

            // An edit of a loaded row marks the table dirty and is saved.
            var row = list.List[0];
            // Sets whichever property reflection reports first on that table's row type.
            row.GetType().GetProperties().First().SetValue(row, "changed");
            Assert.True(list.IsDirty);
            Assert.Contains("changed", list.Save()[0]);
        }

        [Fact]
        public void MalformedLineIsReportedWithItsNumber()
        {
            var rows = new List<List<string>> { new List<string> { "1.1", "a" }, new List<string> { "1.2" } };
            // The first row has two cells and the second has one, and the message counts rows from
            // 1.
            var e = Assert.Throws<FormatException>(() => new BaseMetalDataListVM(rows));
            Assert.Equal("Line number 2 is malformed.", e.Message);
        }

        [Fact]
        public void EmptyTableGetsOneBlankRowAndAddRowInserts()
        {
            var list = new FillerMetalListVM(new List<List<string>>());
            Assert.Single(list.List);
            list.AddRowCmd.Execute(0);
            Assert.Equal(2, list.List.Count);
            Assert.True(list.IsDirty);
            // Both rows are blank, so the first saved row is six empty cells, one per filler metal
            // column.
            Assert.Equal(new[] { "", "", "", "", "", "" }, list.Save()[0]);
        }

        /// <summary>
        /// The blank row of a new user.csv and a row added after a save (which clears IsDirty).
        /// </summary>
        [Fact]
        public void EditOfABlankOrAddedRowMarksTheTableDirty()
        {
            var list = new FillerMetalListVM(new List<List<string>>());
            ((FillerMetalVM)list.List[0]).FillerMetalNameHeader = "G3Si1";
            Assert.True(list.IsDirty);

            list.AddRowCmd.Execute(0);
            // IsDirty is cleared by hand, as a save clears it. The later edit of the added row at
            // index 0 must set it again.
            list.IsDirty = false;
            ((FillerMetalVM)list.List[0]).FillerMetalNameHeader = "G4Si1";
            Assert.True(list.IsDirty);
        }
    }
}
