/*
 * Builds, page by page, a grid that lists each layer's flux fields and flux drying fields, taken
 * from the layer's welding process. Init must run first. It scans every layer, records which
 * column identifiers and which of the two group titles some layer shows, keeps only the layers
 * that show something as rows, and sets the row counts. Generate then reads that shared state
 * (UsedColumns, tableTitles, rows). It lays out group titles in row 0 and column headers in row 1.
 * It then fills one grid row per layer in the requested slice of the filtered rows.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager {
    /// <summary>
    /// Builds the flux table. It shows flux type, trade name and maker, and beside them drying time
    /// and temperature, each column only when some layer shows it.
    /// </summary>
    public class FluxDryingTableManager : TableManagerBase {
        /// <summary>
        /// All layers given by the caller, including those that show no flux or drying field. Only
        /// Init reads this list.
        /// </summary>
        private IList<LayerVM> layerVMs;
        /// <summary>
        /// The filtered layers built by Init. The fromRowIdx and toRowIdx given to Generate index
        /// into this list, not into layerVMs.
        /// </summary>
        private List<LayerVM> rows;
        /// <summary>
        /// Holds "Flux" and/or "SpecialRequirementsForDrying", each at most once, in the order a
        /// layer first needed them.
        /// </summary>
        private List<string> tableTitles;
        public FluxDryingTableManager(IList<LayerVM> layerVMs,
            PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor) {
            this.layerVMs = layerVMs;
            // Row 0 holds the titles and row 1 the column headers, which is why content rows start
            // at grid row 2.
            NHeaderRows = 2;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0) {
            // UsedColumns is sorted by the base class before any column index is read, so header
            // and content loops see the same order.
            SortUsedColumns();
            // PassFromTo is always the first entry, so a count of one means no layer shows a flux
            // or drying field. Past this check, tableTitles always has one or two entries, because
            // every column added in Init also adds its group's title.
            if (UsedColumns.Count <= 1) {
                return null;
            }
            // Example: fromRowIdx 3 and toRowIdx 7 give 4 content rows plus 2 header rows, so 6
            // grid rows.
            var tableManager = new GridTableManager(pageLayoutSettings, new Grid(),
                tableBorderType: TableBorderType.HeaderAndColumnsWithoutTitle,
                rowCount: toRowIdx - fromRowIdx + NHeaderRows,
                columnCount: UsedColumns.Count,
                borderThickness: Table.TABLE_BORDER_THICKNESS);
            // When only one of the two groups is in use, one title covers the start of the table.
            if (tableTitles.Count == 1) {
                var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(tableTitles[0])));
                // With a single title, it starts at column 0 and spans the pass column and the
                // first data column, whichever group that is.
                Grid.SetColumnSpan(description, 2);
                description.StyleTags.Add("TableDescription");
                description.ApplyStyleTags();
                tableManager[0, 0] = description;
            }

            for (var i = 0; i < UsedColumns.Count; i++) {
                // When both groups are in use, each group gets its own title above the first of
                // its columns.
                if (tableTitles.Count == 2) {
                    // The flux title sits over the pass column only when Designation is also
                    // present. Without Designation the flux part has no title of its own.
                    if (UsedColumns[i] == "PassFromTo" && UsedColumns.Contains("Designation")) {
                        var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("Flux")));
                        Grid.SetColumnSpan(description, 2);
                        description.StyleTags.Add("TableDescription");
                        description.ApplyStyleTags();
                        tableManager[0, i] = description;
                    } else if (UsedColumns[i] == "TimeInH") {
                        var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("SpecialRequirementsForDrying")));
                        Grid.SetColumnSpan(description, 2);
                        description.StyleTags.Add("TableDescription");
                        description.ApplyStyleTags();
                        tableManager[0, i] = description;
                    }
                }
                // Every column gets a header in row 1, whatever the titles above it are.
                var header = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(UsedColumns[i])));
                header.StyleTags.Add("TableHeader");
                header.ApplyStyleTags();
                tableManager[1, i] = header;
            }

            // index is the position inside this slice, so grid row = index + 2. It advances even
            // when a layer has no welding process, leaving that grid row empty.
            var index = 0;
            for (var i = fromRowIdx; i < toRowIdx; i++) {
                var layerVM = rows[i];
                // Init keeps only layers whose WeldingProcessVM was non-null when it ran, so this
                // check normally passes.
                if (layerVM.WeldingProcessVM != null) {
                    var wpV = layerVM.WeldingProcessVM;
                    for (var j = 0; j < UsedColumns.Count; j++) {
                        var colIdentifier = UsedColumns[j];
                        // A cell is created for every used column even when the layer lacks the
                        // matching group. That leaves an empty styled cell, so the grid lines stay
                        // whole.
                        var cell = new Cell(tableManager.Grid, styleSheet);
                        if (colIdentifier == "PassFromTo") {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        // Each generic column identifier is filled from the flux or drying
                        // parameter that Init tied to it.
                        if (colIdentifier == "Designation" && ModelTreeHelper.FindParameterGroupVMByName("SAWFlux", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("SAWFlux", "FluxType", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        if (colIdentifier == "Brandname" && ModelTreeHelper.FindParameterGroupVMByName("SAWFlux", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("SAWFlux", "FluxTradename", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        if (colIdentifier == "Manufacturer" && ModelTreeHelper.FindParameterGroupVMByName("SAWFlux", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("SAWFlux", "FluxManufacturer", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        // Drying cells depend only on the Drying group. A layer with flux fields
                        // but no Drying group gets empty time and temperature cells.
                        if (colIdentifier == "TimeInH" && ModelTreeHelper.FindParameterGroupVMByName("Drying", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("Drying", "FluxDryingTime", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        if (colIdentifier == "TemperatureInCelsius" && ModelTreeHelper.FindParameterGroupVMByName("Drying", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("Drying", "FluxDryingTemperature", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        cell.StyleTags.Add("TableContent");
                        cell.ApplyStyleTags();
                        // The offset of 2 skips the title and header rows.
                        tableManager[index + 2, j] = cell;
                    }
                }
                index++;
            }
            // Only a bottom margin is set, separating this table from whatever follows it
            // vertically.
            tableManager.Grid.Margin = new Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return tableManager.Grid;
        }

        public override void Init() {
            // Lists every possible column. The generic identifiers are shared with the filler
            // metal table, and Generate maps them to flux or drying parameters.
            ColumnOrder = new List<Tuple<string, bool>>();
            ColumnOrder.Add(new Tuple<string, bool>("PassFromTo", false));
            ColumnOrder.Add(new Tuple<string, bool>("Designation", false));
            ColumnOrder.Add(new Tuple<string, bool>("Brandname", false));
            ColumnOrder.Add(new Tuple<string, bool>("Manufacturer", false));
            ColumnOrder.Add(new Tuple<string, bool>("TimeInH", false));
            ColumnOrder.Add(new Tuple<string, bool>("TemperatureInCelsius", false));
            rows = new List<LayerVM>();
            UsedColumns = new List<string>();
            // The titles record which groups, flux or drying, are shown by some layer. The count
            // of titles, one or two, picks the title layout used in Generate.
            tableTitles = new List<string>();
            // The pass column is added unconditionally. That is what makes the count-of-one test
            // in Generate mean an empty table.
            UsedColumns.Add("PassFromTo");
            // Each layer can add columns, titles and a row. Columns and titles are added only if
            // new, so many layers showing the same field still give one column.
            foreach (var layerVM in layerVMs) {
                if (layerVM.WeldingProcessVM != null) {
                    var wpV = layerVM.WeldingProcessVM;
                    var nameIsNull = true;
                    // The flux group is optional per welding process. Without it, none of the
                    // three flux columns can come from this layer.
                    var saw = ModelTreeHelper.FindParameterGroupVMByName("SAWFlux", wpV.ParameterGroupVMs);
                    if (saw != null) {
                        // Each parameter lookup is read for Hidden with no null check, so the
                        // group is expected to contain the named parameter.
                        if (!ModelTreeHelper.GetParameterVMForName("FluxType", saw.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Designation", UsedColumns);
                            nameIsNull = false;
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("FluxTradename", saw.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Brandname", UsedColumns);
                            nameIsNull = false;
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("FluxManufacturer", saw.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Manufacturer", UsedColumns);
                            nameIsNull = false;
                        }
                    }
                    // nameIsNull becomes false when any flux field is visible, and then the Flux
                    // title is recorded once for the whole table.
                    if (!nameIsNull) {
                        ContainerUtil.InsertElementIfNew("Flux", tableTitles);
                    }
                    // The drying group is checked on its own, so a layer can add drying columns
                    // even when it has no flux group.
                    var drying = ModelTreeHelper.FindParameterGroupVMByName("Drying", wpV.ParameterGroupVMs);
                    // Plays the same role for the drying fields that nameIsNull plays for the flux
                    // fields.
                    var timeTemperatureIsNull = true;
                    if (drying != null) {
                        if (!ModelTreeHelper.GetParameterVMForName("FluxDryingTime", drying.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("TimeInH", UsedColumns);
                            timeTemperatureIsNull = false;
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("FluxDryingTemperature", drying.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("TemperatureInCelsius", UsedColumns);
                            timeTemperatureIsNull = false;
                        }
                    }
                    if (!timeTemperatureIsNull) {
                        ContainerUtil.InsertElementIfNew("SpecialRequirementsForDrying", tableTitles);
                    }
                    // A layer becomes a row when it shows any field from either group.
                    if (!nameIsNull || !timeTemperatureIsNull) {
                        rows.Add(layerVM);
                    }
                }
            }
            // Every content row may be split across pages, so the splittable count and the content
            // count are both the filtered row count.
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            // Called last, after rows, columns, titles and counts are final.
            InitDone();
        }
    }
}
