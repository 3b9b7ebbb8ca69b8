/*
 * Builds the weaving parameter table from layer view models in two steps. Init must run first: it
 * keeps as rows the layers whose weaving group has at least one visible parameter, and it collects
 * the columns, starting with the pass column. Generate then lays out a grid for a slice of those
 * rows, with the title row and the header row above the content. The two static arrays are paired
 * by index, so a column header leads back to its parameter name at the same position. Generate
 * returns null when only the pass column is used, and the base class's fit check counts that as
 * fitting.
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
    /// Builds the weaving table: for each layer welded with weaving, the oscillation width and
    /// frequency and the residence times left and right, each column only when some layer shows
    /// it.
    /// </summary>
    public class WeavingParametersTableManager : TableManagerBase {
        /// <summary>
        /// The parameters of the layer's weaving group and the header of their columns.
        /// </summary>
        private static readonly string[] weavingParameters = { "OscillationWidth", "OscillationFrequency", "ResidenceTimeLeft", "ResidenceTimeRight" };
        /// <summary>
        /// Must keep the order of weavingParameters, because Init and Generate map between the two
        /// arrays by index; an entry added to one array needs its partner at the same position in
        /// the other.
        /// </summary>
        private static readonly string[] weavingParameterHeaders = { "OscillationWidthInMM", "OscillationFrequencyInPerMin", "ResidenceTimeLeftInS", "ResidenceTimeRightInS" };

        /// <summary>
        /// The layers as handed in; Init filters them into rows.
        /// </summary>
        private IList<LayerVM> layerVMs;
        /// <summary>
        /// Filled by Init. The row indices Generate receives point into this list, not into
        /// layerVMs.
        /// </summary>
        private List<LayerVM> rows;

        public WeavingParametersTableManager(IList<LayerVM> layerVMs, PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor) {
            this.layerVMs = layerVMs;
            // Row 0 holds the table title and row 1 holds the column headers.
            NHeaderRows = 2;
        }

        /// <summary>
        /// fromRowIdx is inclusive and toRowIdx exclusive, both indices into rows.
        /// </summary>
        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0) {
            // Init built ColumnOrder as the pass column followed by the four headers in array
            // order, so this puts the used columns in that order.
            SortUsedColumns();
            // UsedColumns holds the pass column from Init on, so a count of 1 means no layer shows
            // any weaving parameter and there is no table to draw.
            if (UsedColumns.Count <= 1) {
                return null;
            }
            // rowCount covers the two header rows plus the slice. For example, rows 3 to 7 (7
            // excluded) give 4 content rows in grid rows 2 to 5 and a grid of 6 rows.
            var tableManager = new GridTableManager(pageLayoutSettings, new Grid(),
                tableBorderType: TableBorderType.HeaderAndColumnsWithoutTitle,
                rowCount: toRowIdx - fromRowIdx + NHeaderRows,
                columnCount: UsedColumns.Count,
                borderThickness: Table.TABLE_BORDER_THICKNESS);
            var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("WeavingParameters")));
            // The title spans the first two columns. Min keeps the span inside the grid, and the
            // check above already guarantees at least two columns.
            Grid.SetColumnSpan(description, Math.Min(2, UsedColumns.Count));
            description.StyleTags.Add("TableDescription");
            description.ApplyStyleTags();
            tableManager[0, 0] = description;

            for (var i = 0; i < UsedColumns.Count; i++) {
                var header = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(UsedColumns[i])));
                header.StyleTags.Add("TableHeader");
                header.ApplyStyleTags();
                tableManager[1, i] = header;
            }

            // Counts the rows of this slice from 0, so the first row of any slice lands on grid
            // row 2, below title and header.
            var index = 0;
            for (var i = fromRowIdx; i < toRowIdx; i++) {
                var layerVM = rows[i];
                // Init only took layers for which this same lookup found a group.
                var weavingGroup = ModelTreeHelper.FindParameterGroupVMByName("WeavingParameters", layerVM.ParameterGroupVMs);
                for (var j = 0; j < UsedColumns.Count; j++) {
                    var colIdentifier = UsedColumns[j];
                    var cell = new Cell(tableManager.Grid, styleSheet);
                    // The pass column reads TestPassNumber from the layer's own parameters, not
                    // from its weaving group.
                    if (colIdentifier == "PassFromTo") {
                        cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                    } else {
                        // Maps the header back to its parameter by shared index; for example,
                        // "ResidenceTimeLeftInS" is at index 2 and gives "ResidenceTimeLeft". Each
                        // row gets a cell in every used column, even if that layer hides the
                        // parameter, because the columns are gathered from all layers together.
                        var parameterName = weavingParameters[Array.IndexOf(weavingParameterHeaders, colIdentifier)];
                        cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName(parameterName, weavingGroup.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                    }
                    cell.StyleTags.Add("TableContent");
                    cell.ApplyStyleTags();
                    // The offset of 2 matches NHeaderRows.
                    tableManager[index + 2, j] = cell;
                }
                index++;
            }
            // Only the bottom margin is set; the base class's fit check measures without it.
            tableManager.Grid.Margin = new Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return tableManager.Grid;
        }

        /// <summary>
        /// A layer has the weaving group only while its weaving type is a weaving pass; only
        /// layers that show one of its parameters become rows.
        /// </summary>
        public override void Init() {
            // Rebuilt on every Init: the pass column first, then the four weaving headers in array
            // order, each paired with false.
            ColumnOrder = new List<Tuple<string, bool>>();
            ColumnOrder.Add(new Tuple<string, bool>("PassFromTo", false));
            foreach (var header in weavingParameterHeaders) {
                ColumnOrder.Add(new Tuple<string, bool>(header, false));
            }
            rows = new List<LayerVM>();
            UsedColumns = new List<string>();
            // Added before any layer is examined, so it leads the table even when no weaving
            // column follows.
            UsedColumns.Add("PassFromTo");
            foreach (var layerVM in layerVMs) {
                var weavingGroup = ModelTreeHelper.FindParameterGroupVMByName("WeavingParameters", layerVM.ParameterGroupVMs);
                // Layers without a weaving group get no row.
                if (weavingGroup == null) {
                    continue;
                }
                var layerShowsWeaving = false;
                for (var i = 0; i < weavingParameters.Length; i++) {
                    // Columns gather across all layers: a parameter visible in any single layer
                    // gives the table that column.
                    if (!ModelTreeHelper.GetParameterVMForName(weavingParameters[i], weavingGroup.ParameterVMs).Hidden) {
                        ContainerUtil.InsertElementIfNew(weavingParameterHeaders[i], UsedColumns);
                        layerShowsWeaving = true;
                    }
                }
                // A layer that has the group but hides all four of its parameters gets no row.
                if (layerShowsWeaving) {
                    rows.Add(layerVM);
                }
            }
            // Every row may be split between pages, and content rows equal the splittable rows;
            // with no rows the table appears on no page.
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            // Lets ComputeSplittRowIndex run; it throws until this is called.
            InitDone();
        }
    }
}
