/*
 * Builds the filler-metal table of a document page: one row per weld layer that has a visible
 * filler-metal parameter, with a pass column plus designation, brand name and manufacturer
 * columns. Init must run first; it filters the layers into rows, collects the columns any of them
 * needs and reports the row counts to the base class. Generate then renders a slice of those rows
 * into a WPF Grid through GridTableManager, with a title row and a header row above the content. A
 * page can call Generate several times with different row ranges to split the table.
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
    public class FillerMetalTableManager : TableManagerBase {
        /// <summary>
        /// Passed to the designation cell so that it can format the filler-metal value.
        /// </summary>
        private DocumentSettings documentSettings;
        /// <summary>
        /// All layers given to the constructor; Init reads these, while Generate reads only the
        /// filtered rows.
        /// </summary>
        private IList<LayerVM> layerVMs;
        /// <summary>
        /// Layers that have a welding process and at least one non-hidden filler-metal parameter,
        /// in the order of layerVMs; Generate indexes into this list.
        /// </summary>
        private List<LayerVM> rows;
        public FillerMetalTableManager(IList<LayerVM> layerVMs, DocumentSettings documentSettings, PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor) {
            this.layerVMs = layerVMs;
            this.documentSettings = documentSettings;
            // One row holds the table title and one holds the column headers.
            NHeaderRows = 2;
        }

        /// <summary>
        /// fromRowIdx is inclusive and toRowIdx exclusive, both indexes into rows; for example from
        /// 2 to 5 gives 3 content rows and a grid of 5 rows, with the content in grid rows 2 to 4.
        /// </summary>
        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0) {
            SortUsedColumns();
            // PassFromTo is always in UsedColumns, so a count of one means no layer has a visible
            // filler-metal column and no table is drawn.
            if (UsedColumns.Count <= 1) {
                return null;
            }
            var tableManager = new GridTableManager(pageLayoutSettings, new Grid(),
                tableBorderType: TableBorderType.HeaderAndColumnsWithoutTitle,
                rowCount: toRowIdx - fromRowIdx + NHeaderRows,
                columnCount: UsedColumns.Count,
                borderThickness: Table.TABLE_BORDER_THICKNESS);
            var description = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("FillerMetal")));
            // Spanning two columns is within bounds because the early return guarantees at least
            // two columns.
            Grid.SetColumnSpan(description, 2);
            description.StyleTags.Add("TableDescription");
            description.ApplyStyleTags();

            tableManager[0, 0] = description;

            for (var i = 0; i < UsedColumns.Count; i++) {
                var header = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(UsedColumns[i])));
                header.StyleTags.Add("TableHeader");
                header.ApplyStyleTags();
                tableManager[1, i] = header;
            }

            // index counts content rows from zero within this slice, and the offset of 2 skips the
            // title and header rows.
            var index = 0;
            for (var i = fromRowIdx; i < toRowIdx; i++) {
                var layerVM = rows[i];
                // Every layer in rows already passed this check in Init, so each one gets a full
                // row of cells.
                if (layerVM.WeldingProcessVM != null) {
                    var wpV = layerVM.WeldingProcessVM;
                    for (var j = 0; j < UsedColumns.Count; j++) {
                        var colIdentifier = UsedColumns[j];
                        // A column matching none of the branches below still gets an empty cell,
                        // so its borders and style stay consistent with the rest of the row.
                        var cell = new Cell(tableManager.Grid, styleSheet);
                        if (colIdentifier == "PassFromTo") {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        // The designation column is rendered with the gas/metal text control,
                        // which also takes the welding process and the document settings, unlike
                        // the plain value controls in the other columns.
                        if (colIdentifier == "Designation" && ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMGasMetalTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "FillerMetal", wpV.ParameterGroupVMs), wpV, documentSettings, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        if (colIdentifier == "Brandname" && ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "Brandname", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        if (colIdentifier == "Manufacturer" && ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", wpV.ParameterGroupVMs) != null) {
                            cell.CellContent = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "Manufacturer", wpV.ParameterGroupVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        cell.StyleTags.Add("TableContent");
                        cell.ApplyStyleTags();
                        tableManager[index + 2, j] = cell;
                    }
                }
                index++;
            }
            tableManager.Grid.Margin = new Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return tableManager.Grid;
        }

        public override void Init() {
            // The bool in each tuple is false for every column here; the list sets the order in
            // which used columns are sorted.
            ColumnOrder = new List<Tuple<string, bool>>();
            ColumnOrder.Add(new Tuple<string, bool>("PassFromTo", false));
            ColumnOrder.Add(new Tuple<string, bool>("Designation", false));
            ColumnOrder.Add(new Tuple<string, bool>("Brandname", false));
            ColumnOrder.Add(new Tuple<string, bool>("Manufacturer", false));
            rows = new List<LayerVM>();
            UsedColumns = new List<string>();
            // The pass column is added up front and unconditionally, so it appears even when no
            // other column does.
            UsedColumns.Add("PassFromTo");
            foreach (var layerVM in layerVMs) {
                if (layerVM.WeldingProcessVM != null) {
                    var wpV = layerVM.WeldingProcessVM;
                    // Stays true until one of the three filler-metal parameters of this layer is
                    // found to be visible.
                    var nameIsNull = true;
                    var parameterGroup = ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", wpV.ParameterGroupVMs);
                    if (parameterGroup != null) {
                        if (!ModelTreeHelper.GetParameterVMForName("FillerMetal", parameterGroup.ParameterVMs).Hidden) {
                            // InsertElementIfNew keeps each column name at most once, however many
                            // layers show it.
                            ContainerUtil.InsertElementIfNew("Designation", UsedColumns);
                            nameIsNull = false;
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("Brandname", parameterGroup.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Brandname", UsedColumns);
                            nameIsNull = false;
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("Manufacturer", parameterGroup.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Manufacturer", UsedColumns);
                            nameIsNull = false;
                        }
                    }
                    if (!nameIsNull) {
                        rows.Add(layerVM);
                    }
                }
            }
            // Every filtered row may be put on a separate page, so all rows are splittable and
            // they are the table's whole content.
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            // Called only after rows and UsedColumns are filled.
            InitDone();
        }
    }
}
