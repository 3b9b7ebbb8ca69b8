using System;
using System.Collections.Generic;
using System.Linq;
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
    /// Builds the gas table. Beside the pass it shows the shielding gas and the purging gas of
    /// each layer, each with its flow and its pre- and postflow time, every column only when some
    /// layer shows it. Each gas gets a title over its own columns.
    /// </summary>
    public class ShieldingGasPurgingGasTableManager : TableManagerBase {
        /// <summary>
        /// The two gas groups; the gas parameter of each is named like its group.
        /// </summary>
        private static readonly string[] gasGroups = { "ShieldingGas", "PurgingGas" };
        /// <summary>
        /// The parameters of a gas group after the gas itself, with the header of their columns.
        /// </summary>
        private static readonly string[] gasParameters = { "GasFlow", "PreflowTime", "PostflowTime" };
        private static readonly string[] gasParameterHeaders = { "GasFlowInLPerMin", "PreflowTimeInS", "PostflowTimeInS" };

        private DocumentSettings documentSettings;
        private IList<LayerVM> layerVMs;
        private List<LayerVM> rows;
        private List<string> tableTitles;

        public ShieldingGasPurgingGasTableManager(IList<LayerVM> layerVMs, DocumentSettings documentSettings, PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor) {
            this.layerVMs = layerVMs;
            this.documentSettings = documentSettings;
            // Row 0 holds the gas titles and row 1 the column headers.
            NHeaderRows = 2;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0) {
            SortUsedColumns();
            if (UsedColumns.Count <= 1) {
                return null;
            }
            var tableManager = new GridTableManager(pageLayoutSettings, new Grid(),
                tableBorderType: TableBorderType.HeaderAndColumnsWithoutTitle,
                rowCount: toRowIdx - fromRowIdx + NHeaderRows,
                columnCount: UsedColumns.Count,
                borderThickness: Table.TABLE_BORDER_THICKNESS);

            // Each gas title stands over the first of its columns and spans all of them.
            foreach (var gasGroup in tableTitles) {
                var firstColumn = UsedColumns.FindIndex(c => GroupOf(c) == gasGroup);
                var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(gasGroup)));
                Grid.SetColumnSpan(description, UsedColumns.Count(c => GroupOf(c) == gasGroup));
                description.StyleTags.Add("TableDescription");
                description.ApplyStyleTags();
                tableManager[0, firstColumn] = description;
            }

            for (var i = 0; i < UsedColumns.Count; i++) {
                var header = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(HeaderOf(UsedColumns[i]))));
                header.StyleTags.Add("TableHeader");
                header.ApplyStyleTags();
                tableManager[1, i] = header;
            }

            var index = 0;
            for (var i = fromRowIdx; i < toRowIdx; i++) {
                var layerVM = rows[i];
                var wpV = layerVM.WeldingProcessVM;
                for (var j = 0; j < UsedColumns.Count; j++) {
                    var colIdentifier = UsedColumns[j];
                    var cell = new Cell(tableManager.Grid, styleSheet);
                    if (colIdentifier == "PassFromTo") {
                        cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                    } else {
                        // A layer without this gas group gets an empty styled cell in its columns.
                        var gasGroup = ModelTreeHelper.FindParameterGroupVMByName(GroupOf(colIdentifier), wpV.ParameterGroupVMs);
                        if (gasGroup != null) {
                            var parameterVM = ModelTreeHelper.GetParameterVMForName(ParameterOf(colIdentifier), gasGroup.ParameterVMs);
                            if (parameterVM.TypeEquals("Gas")) {
                                cell.CellContent = new ParameterVMGasMetalTextUC(parameterVM, wpV, documentSettings, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                            } else {
                                cell.CellContent = new ParameterVMValueTextUC(parameterVM, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                            }
                        }
                    }
                    cell.StyleTags.Add("TableContent");
                    cell.ApplyStyleTags();
                    tableManager[index + 2, j] = cell;
                }
                index++;
            }
            tableManager.Grid.Margin = new Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return tableManager.Grid;
        }

        /// <summary>
        /// A gas column is named "group.parameter", e.g. "PurgingGas.GasFlow"; the gas itself is
        /// "PurgingGas.PurgingGas".
        /// </summary>
        public override void Init() {
            ColumnOrder = new List<Tuple<string, bool>>();
            ColumnOrder.Add(new Tuple<string, bool>("PassFromTo", false));
            foreach (var gasGroup in gasGroups) {
                ColumnOrder.Add(new Tuple<string, bool>(gasGroup + "." + gasGroup, false));
                foreach (var gasParameter in gasParameters) {
                    ColumnOrder.Add(new Tuple<string, bool>(gasGroup + "." + gasParameter, false));
                }
            }
            rows = new List<LayerVM>();
            UsedColumns = new List<string>();
            tableTitles = new List<string>();
            UsedColumns.Add("PassFromTo");
            foreach (var layerVM in layerVMs) {
                if (layerVM.WeldingProcessVM != null) {
                    var layerShowsGas = false;
                    foreach (var gasGroup in gasGroups) {
                        var parameterGroup = ModelTreeHelper.FindParameterGroupVMByName(gasGroup, layerVM.WeldingProcessVM.ParameterGroupVMs);
                        if (parameterGroup == null) {
                            continue;
                        }
                        foreach (var parameterName in new[] { gasGroup }.Concat(gasParameters)) {
                            if (!ModelTreeHelper.GetParameterVMForName(parameterName, parameterGroup.ParameterVMs).Hidden) {
                                ContainerUtil.InsertElementIfNew(gasGroup + "." + parameterName, UsedColumns);
                                ContainerUtil.InsertElementIfNew(gasGroup, tableTitles);
                                layerShowsGas = true;
                            }
                        }
                    }
                    if (layerShowsGas) {
                        rows.Add(layerVM);
                    }
                }
            }
            // The titles go in the order of the columns.
            tableTitles = gasGroups.Where(tableTitles.Contains).ToList();
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            InitDone();
        }

        private static string GroupOf(string column) {
            return column.Split('.')[0];
        }

        private static string ParameterOf(string column) {
            return column.Split('.').Last();
        }

        /// <summary>
        /// The gas column is headed "Designation", the others by the name with the unit.
        /// </summary>
        private static string HeaderOf(string column) {
            if (column == "PassFromTo") {
                return column;
            }
            var parameterIdx = Array.IndexOf(gasParameters, ParameterOf(column));
            return parameterIdx < 0 ? "Designation" : gasParameterHeaders[parameterIdx];
        }
    }
}
