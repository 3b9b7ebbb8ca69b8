/*
 * Builds the WPF grid for the welding details table. Init scans every layer view model once. It
 * decides which columns any layer makes visible and turns each layer into one or more table rows.
 * Generate then draws a slice of those rows as a grid. A row pairs a layer with either null or one
 * of its ElectricalParameters groups, so a layer with an electrode number splits into one row per
 * electrode group. Init must run before Generate, because Generate reads the rows, UsedColumns and
 * the two travel speed flags that Init fills. Pulse and current-profile parameters appear as a
 * small table nested in the welding current cell, built by a private helper that both methods
 * call.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Editor;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using System;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager {
    /// <summary>
    /// Table manager with a two-row header and one content row per entry in rows; Init counts all
    /// of those content rows as splittable.
    /// </summary>
    public class DetailsForWeldingTableManager : TableManagerBase {
        /// <summary>
        /// Layers as passed to the constructor. Only Init reads them, and it derives rows from them
        /// in list order.
        /// </summary>
        IList<LayerVM> origLayerVMs;
        List<Tuple<LayerVM, ParameterGroupVM, bool>> rows; // 3. Spalte zeigt an, ob Row erster row des Layers ist
        /// <summary>
        /// Set by Init when any layer's manual electrical group shows RunoutLength. Together with
        /// travelSpeedColumnInUse it picks the header text of the combined travel speed column.
        /// </summary>
        bool runoutLengthBurnoffTimeInUse;
        /// <summary>
        /// Set by Init when any layer's ElectricalParameters group shows TravelSpeed. Both flags
        /// can be true when layers mix automatic and manual processes, and then the header carries
        /// both labels on two lines.
        /// </summary>
        bool travelSpeedColumnInUse;
        /// <summary>
        /// Handed to the editor provider of each Process cell, along with the layer and the text
        /// control.
        /// </summary>
        IWpsDocumentActions wpsDocActions;

        public DetailsForWeldingTableManager(IList<LayerVM> layerVMs, IWpsDocumentActions wpsDocActions, PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor) {
            this.origLayerVMs = layerVMs;
            this.wpsDocActions = wpsDocActions;

            // Counts the title row and the column header row. Generate places content rows after
            // these two, at grid row rowIdx + 2.
            NHeaderRows = 2;
        }

        /// <summary>
        /// Draws the rows whose index runs from fromRowIdx inclusive to toRowIdx exclusive. Indexes
        /// beyond rows select nothing, and the page number arguments are not read. Example: with
        /// five rows, fromRowIdx 2 and toRowIdx 4 draw rows 2 and 3 into grid rows 2 and 3, below
        /// the title and header.
        /// </summary>
        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0) {
            // Called before either loop below reads UsedColumns, so the header labels and the
            // content cells index the list in the same state.
            SortUsedColumns();
            List<Tuple<LayerVM, ParameterGroupVM, bool>> rowsToDraw = new List<Tuple<LayerVM, ParameterGroupVM, bool>>(); // holds the rows instructed to generate

            int j = 0;
            // Filters by position in rows, not by layer, so a layer split into electrode rows can
            // be divided between two calls.
            foreach (Tuple<LayerVM, ParameterGroupVM, bool> layerVM_ParameterGroup in rows) {
                if (fromRowIdx <= j && j < toRowIdx) { rowsToDraw.Add(layerVM_ParameterGroup); }
                j++;
            }

            // The grid gets one column per used column and two extra rows, so header and content
            // cells line up by column index.
            GridTableManager gridMgr = new GridTableManager(this.pageLayoutSettings, new Grid(), rowsToDraw.Count + 2, UsedColumns.Count, Table.TABLE_BORDER_THICKNESS, TableBorderType.HeaderAndColumnsWithoutTitle); // two rows for the header

            Cell cell = new Cell(gridMgr.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("DetailsForWelding")));
            // The title occupies row 0 and spans the first three columns.
            Grid.SetColumnSpan(cell, 3);
            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            gridMgr[0, 0] = cell; // title

            List<string> localizedValueNames = new List<string>();
            // Builds one header label per used column. The combined travel speed column gets one
            // of three labels, chosen by the two flags. Init adds that column only while setting
            // one of the flags, so one branch always matches and the label list has as many
            // entries as UsedColumns.
            for (int i = 0; i < UsedColumns.Count; i++) {
                if (UsedColumns[i] == "TravelSpeedOrRunoutLengthBurnoffTime") {
                    if (travelSpeedColumnInUse && runoutLengthBurnoffTimeInUse) {
                        localizedValueNames.Add(DocumentLocalizer.Instance.LocalizeWithHypenInfo("TravelSpeedInCmPerMin") + "\n" + DocumentLocalizer.Instance.LocalizeWithHypenInfo("RunoutLengthInMMBurnoffTimeInS"));
                    } else if (travelSpeedColumnInUse) {
                        localizedValueNames.Add(DocumentLocalizer.Instance.LocalizeWithHypenInfo("TravelSpeedInCmPerMin"));
                    } else if (runoutLengthBurnoffTimeInUse) {
                        localizedValueNames.Add(DocumentLocalizer.Instance.LocalizeWithHypenInfo("RunoutLengthInMMBurnoffTimeInS"));
                    }
                } else {
                    localizedValueNames.Add(DocumentLocalizer.Instance.LocalizeWithHypenInfo(UsedColumns[i]));
                }
            }

            for (int i = 0; i < localizedValueNames.Count; i++) {
                cell = new Cell(gridMgr.Grid, styleSheet, new HeaderTextBlock(localizedValueNames[i]));
                cell.StyleTags.Add("TableHeader");
                cell.ApplyStyleTags();
                gridMgr[1, i] = cell; // header values
            }
            // Every used column gets a cell in each content row, even when nothing matches and the
            // StackPanel stays empty. Values that belong to the whole layer are shown only on its
            // first row, so those cells stay blank on the electrode rows that follow.
            for (int rowIdx = 0; rowIdx < rowsToDraw.Count(); rowIdx++) {
                LayerVM layerVM = rowsToDraw[rowIdx].Item1;
                bool firstRowOfLayer = rowsToDraw[rowIdx].Item3;

                for (int columnIdx = 0; columnIdx < UsedColumns.Count; columnIdx++) {
                    string UsedColumn = UsedColumns[columnIdx];
                    Cell contentCell = new Cell(gridMgr.Grid, styleSheet, null);
                    ParameterVM pv = null;
                    StackPanel sp = new StackPanel();
                    // These four columns come from the layer itself, not from the welding process,
                    // so they are filled even when WeldingProcessVM is null.
                    if (firstRowOfLayer && UsedColumn == "PassFromTo") {
                        pv = ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs);
                        sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                    } else if (firstRowOfLayer && UsedColumn == "WeldingPositions") {
                        pv = ModelTreeHelper.GetParameterVMForName("WeldingPositions", layerVM.ParameterVMs);
                        sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                    } else if (firstRowOfLayer && UsedColumn == "PassType") {
                        pv = ModelTreeHelper.GetParameterVMForName("LayerType", layerVM.ParameterVMs);
                        sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                    } else if (firstRowOfLayer && UsedColumn == "Process") {
                        var pvUC = new SimpleTextUC(isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        // Binds to the WeldingProcessVM.Number path on the layer instead of
                        // reading the value once. WPF then refreshes the text when that property
                        // changes and notifies.
                        pvUC.SetBinding(SimpleTextUC.TextProperty, new System.Windows.Data.Binding { Path = new PropertyPath("WeldingProcessVM.Number"), Source = layerVM });
                        pvUC.EditorProvider = new ProcessNumberEditorUCProvider(wpsDocActions, layerVM, pvUC);
                        sp.Children.Add(pvUC);
                    }
                    // A layer without a welding process shows nothing beyond the four layer
                    // columns.
                    if (layerVM.WeldingProcessVM != null) {
                        WeldingProcessVM weldingProcessVM = layerVM.WeldingProcessVM;
                        // Both groups are looked up, but the ElectricalParameters group takes
                        // precedence. The manual group is used only when the process has no
                        // ElectricalParameters group at all.
                        ParameterGroupVM electricalPVM = ModelTreeHelper.FindParameterGroupVMByName("ElectricalParameters", weldingProcessVM.ParameterGroupVMs);
                        ParameterGroupVM manElectricalPVM = ModelTreeHelper.FindParameterGroupVMByName("ManualElectricalParameters", weldingProcessVM.ParameterGroupVMs);
                        // When the process has no FillerMetal group, the diameter is skipped and
                        // the cell stays empty.
                        if (firstRowOfLayer && UsedColumn == "FillerMetalDiameterInMM" && ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", weldingProcessVM.ParameterGroupVMs) != null) {
                            pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "Diameter", weldingProcessVM.ParameterGroupVMs);
                            sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                        }
                        if (electricalPVM != null) {
                            // The electrical columns in this branch appear on every row, not just
                            // the first. Item2 null means the layer was not split, so values come
                            // from the process's ElectricalParameters group found by name.
                            // Otherwise they come from that row's own electrode group. An unsplit
                            // row shows no electrode number.
                            if (UsedColumn == "ElectrodeNumber" && rowsToDraw[rowIdx].Item2 != null) {
                                pv = ModelTreeHelper.GetParameterVMForName("ElectrodeNumber", rowsToDraw[rowIdx].Item2.ParameterVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (UsedColumn == "WeldingCurrentInA") {
                                if (rowsToDraw[rowIdx].Item2 == null) {
                                    // The nested pulse table appears only on unsplit rows.
                                    // Electrode rows show just their own current value.
                                    Grid nestedTable = GenerateNestedWeldingCurrentTable(weldingProcessVM);
                                    pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "WeldingCurrent", weldingProcessVM.ParameterGroupVMs);
                                    ParameterVMValueTextUC pvVT = new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                                    sp.Children.Add(pvVT);
                                    if (nestedTable != null) {
                                        // Widens this column so the nested table fits. Later rows
                                        // with a nested table set the same width again.
                                        gridMgr.SetColumWidth(columnIdx, "200");
                                        sp.Children.Add(nestedTable);
                                    }
                                } else {
                                    ParameterVMValueTextUC pvVT = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("WeldingCurrent", rowsToDraw[rowIdx].Item2.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                                    sp.Children.Add(pvVT);
                                }
                            } else if (UsedColumn == "WeldingVoltageInV") {
                                if (rowsToDraw[rowIdx].Item2 == null) {
                                    pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "WeldingVoltage", weldingProcessVM.ParameterGroupVMs);
                                    sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                } else {
                                    ParameterVMValueTextUC pvVT = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("WeldingVoltage", rowsToDraw[rowIdx].Item2.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                                    sp.Children.Add(pvVT);
                                }
                            } else if (UsedColumn == "Polarity") {
                                if (rowsToDraw[rowIdx].Item2 == null) {
                                    pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "CurrentPolarity", weldingProcessVM.ParameterGroupVMs);
                                    sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                } else {
                                    ParameterVMValueTextUC pvVT = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("CurrentPolarity", rowsToDraw[rowIdx].Item2.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                                    sp.Children.Add(pvVT);
                                }
                            } else if (UsedColumn == "WireFeedSpeedInMPerMin") {
                                if (rowsToDraw[rowIdx].Item2 == null) {
                                    pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "WireFeedSpeed", weldingProcessVM.ParameterGroupVMs);
                                    sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                } else {
                                    ParameterVMValueTextUC pvVT = new ParameterVMValueTextUC(ModelTreeHelper.GetParameterVMForName("WireFeedSpeed", rowsToDraw[rowIdx].Item2.ParameterVMs), isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                                    sp.Children.Add(pvVT);
                                }
                            } else if (firstRowOfLayer && UsedColumn == "TravelSpeedOrRunoutLengthBurnoffTime") {
                                pv = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "TravelSpeed", weldingProcessVM.ParameterGroupVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (firstRowOfLayer && UsedColumn == "HeatInputInKJPerCM") {
                                var weldingCurrentPVM = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ElectricalParameters", "WeldingCurrent", weldingProcessVM.ParameterGroupVMs);
                                // Heat input is read from the process's own parameters, not from
                                // the electrical group. It is left out whenever the welding
                                // current is hidden.
                                var heatInputPVM = ModelTreeHelper.GetParameterVMForName("HeatInput", weldingProcessVM.ParameterVMs);
                                if (!weldingCurrentPVM.Hidden) {
                                    sp.Children.Add(new ParameterVMValueTextUC(heatInputPVM, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                }
                            }
                        } else if (manElectricalPVM != null) {
                            // Manual electrical values belong to the whole layer, so they appear
                            // only on its first row. Manual-only layers never split into electrode
                            // rows, because Init splits a layer only when it has an
                            // ElectricalParameters group.
                            if (firstRowOfLayer && UsedColumn == "WeldingCurrentInA") {
                                pv = ModelTreeHelper.GetParameterVMForName("WeldingCurrent", manElectricalPVM.ParameterVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (firstRowOfLayer && UsedColumn == "WeldingVoltageInV") {
                                pv = ModelTreeHelper.GetParameterVMForName("WeldingVoltage", manElectricalPVM.ParameterVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (firstRowOfLayer && UsedColumn == "Polarity") {
                                pv = ModelTreeHelper.GetParameterVMForName("CurrentPolarity", manElectricalPVM.ParameterVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (firstRowOfLayer && UsedColumn == "WireFeedSpeedInMPerMin") {
                                pv = ModelTreeHelper.GetParameterVMForName("WireFeedSpeed", manElectricalPVM.ParameterVMs);
                                sp.Children.Add(new ParameterVMValueTextUC(pv, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                            } else if (firstRowOfLayer && UsedColumn == "TravelSpeedOrRunoutLengthBurnoffTime") {
                                var runoutLengthPVM = ModelTreeHelper.GetParameterVMForName("RunoutLength", manElectricalPVM.ParameterVMs);
                                var burnoffPVM = ModelTreeHelper.GetParameterVMForName("BurnoffTime", manElectricalPVM.ParameterVMs);
                                // Runout length and burnoff time share one cell as value, slash,
                                // value, centered in a WrapPanel that can wrap the pair when the
                                // column is narrow.
                                WrapPanel ptPanel = new WrapPanel() { HorizontalAlignment = HorizontalAlignment.Center };
                                ptPanel.Children.Add(new ParameterVMValueTextUC(runoutLengthPVM, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                ptPanel.Children.Add(new HeaderTextBlock("/"));
                                ptPanel.Children.Add(new ParameterVMValueTextUC(burnoffPVM, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                sp.Children.Add(ptPanel);
                            } else if (firstRowOfLayer && UsedColumn == "HeatInputInKJPerCM") {
                                var weldingCurrentPVM = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("ManualElectricalParameters", "WeldingCurrent", weldingProcessVM.ParameterGroupVMs);
                                var heatInputPVM = ModelTreeHelper.GetParameterVMForName("HeatInput", weldingProcessVM.ParameterVMs);
                                if (!weldingCurrentPVM.Hidden) {
                                    sp.Children.Add(new ParameterVMValueTextUC(heatInputPVM, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center));
                                }
                            }
                        }
                    }
                    contentCell.CellContent = sp;
                    contentCell.StyleTags.Add("TableContent");
                    contentCell.ApplyStyleTags();
                    // Offset by two to skip the title and header rows.
                    gridMgr[rowIdx + 2, columnIdx] = contentCell;
                }
            }

            // add a bottom margin, so that later added tables - or images - don't have to be limited in size to avoid collision

            gridMgr.Grid.Margin = new Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);

            return gridMgr.Grid;
        }

        /// <summary>
        /// Creates fresh ColumnOrder, UsedColumns and rows lists, then fills them from
        /// origLayerVMs. ColumnOrder lists every possible column in display order. A column is
        /// added when any layer shows it, so a column visible in one layer appears on every row.
        /// The row counts are set before InitDone is called.
        /// </summary>
        public override void Init() {
            this.ColumnOrder = new List<Tuple<string, bool>>();
            this.ColumnOrder.Add(new Tuple<string, bool>("PassFromTo", false)); 
            this.ColumnOrder.Add(new Tuple<string, bool>("WeldingPositions", false)); 
            this.ColumnOrder.Add(new Tuple<string, bool>("PassType", false)); 
            this.ColumnOrder.Add(new Tuple<string, bool>("Process", false)); 
            this.ColumnOrder.Add(new Tuple<string, bool>("FillerMetalDiameterInMM", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("ElectrodeNumber", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("WeldingCurrentInA", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("WeldingVoltageInV", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("Polarity", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("WireFeedSpeedInMPerMin", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("TravelSpeedOrRunoutLengthBurnoffTime", false));
            this.ColumnOrder.Add(new Tuple<string, bool>("HeatInputInKJPerCM", false));
            this.rows = new List<Tuple<LayerVM, ParameterGroupVM, bool>>();
            this.UsedColumns = new List<string>();
            // PassFromTo and Process are present whatever is visible. Every other column is added
            // only when some layer shows the matching parameter.
            this.UsedColumns.Add("PassFromTo");
            this.UsedColumns.Add("Process");

            foreach (LayerVM layerVM in origLayerVMs) {
                bool splitIntoElectrodeRows = false;

                if (!ModelTreeHelper.GetParameterVMForName("WeldingPositions", layerVM.ParameterVMs).Hidden) {
                    ContainerUtil.InsertElementIfNew("WeldingPositions", UsedColumns);
                }
                if (!ModelTreeHelper.GetParameterVMForName("LayerType", layerVM.ParameterVMs).Hidden) {
                    ContainerUtil.InsertElementIfNew("PassType", UsedColumns);
                }

                if (layerVM.WeldingProcessVM != null) {
                    WeldingProcessVM weldingProcessVM = layerVM.WeldingProcessVM;
                    ParameterGroupVM paramGrp = ModelTreeHelper.FindParameterGroupVMByName("FillerMetal", weldingProcessVM.ParameterGroupVMs);
                    if (paramGrp != null) {
                        if (!ModelTreeHelper.GetParameterVMForName("Diameter", paramGrp.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("FillerMetalDiameterInMM", UsedColumns);
                        }
                    }

                    ParameterGroupVM electricalPVM = ModelTreeHelper.FindParameterGroupVMByName("ElectricalParameters", weldingProcessVM.ParameterGroupVMs);
                    ParameterGroupVM manElectricalPVM = ModelTreeHelper.FindParameterGroupVMByName("ManualElectricalParameters", weldingProcessVM.ParameterGroupVMs);
                    if (electricalPVM != null) {
                        var elNParam = ModelTreeHelper.FindParameterVMForName("ElectrodeNumber", electricalPVM.ParameterVMs);
                        // Splitting depends only on the ElectrodeNumber parameter existing, even
                        // when it is hidden. The ElectrodeNumber column itself is added only when
                        // the parameter is visible.
                        if (elNParam != null) splitIntoElectrodeRows = true;
                        if (elNParam != null && !elNParam.Hidden) {
                            ContainerUtil.InsertElementIfNew("ElectrodeNumber", UsedColumns);
                        }
                        // Because of the short-circuit, the nested pulse table is built only when
                        // WeldingCurrent is hidden, and only its non-null result matters. The
                        // column therefore also appears when the current is hidden but some pulse
                        // or current-profile parameter is visible.
                        if (!ModelTreeHelper.GetParameterVMForName("WeldingCurrent", electricalPVM.ParameterVMs).Hidden || GenerateNestedWeldingCurrentTable(weldingProcessVM) != null) {
                            ContainerUtil.InsertElementIfNew("WeldingCurrentInA", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("WeldingVoltage", electricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("WeldingVoltageInV", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("CurrentPolarity", electricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Polarity", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("WireFeedSpeed", electricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("WireFeedSpeedInMPerMin", UsedColumns);
                        }
                        // TravelSpeed here and RunoutLength in the manual branch feed the same
                        // combined column. Each sets its own flag so that Generate can label the
                        // header.
                        if (!ModelTreeHelper.GetParameterVMForName("TravelSpeed", electricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("TravelSpeedOrRunoutLengthBurnoffTime", UsedColumns);
                            travelSpeedColumnInUse = true;
                        }
                    } else if (manElectricalPVM != null) {
                        if (!ModelTreeHelper.GetParameterVMForName("WeldingCurrent", manElectricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("WeldingCurrentInA", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("WeldingVoltage", manElectricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("WeldingVoltageInV", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("CurrentPolarity", manElectricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("Polarity", UsedColumns);
                        }
                        if (!ModelTreeHelper.GetParameterVMForName("WireFeedSpeed", manElectricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("WireFeedSpeedInMPerMin", UsedColumns);
                        }
                        // Only RunoutLength's visibility decides the column here. Generate places
                        // BurnoffTime beside it without checking its visibility.
                        if (!ModelTreeHelper.GetParameterVMForName("RunoutLength", manElectricalPVM.ParameterVMs).Hidden) {
                            ContainerUtil.InsertElementIfNew("TravelSpeedOrRunoutLengthBurnoffTime", UsedColumns);
                            runoutLengthBurnoffTimeInUse = true;
                        }
                    }
                    // Checks the columns gathered so far from this and earlier layers. Heat input
                    // is added once all three columns exist, even when different layers supplied
                    // them. Layers without a welding process never reach this check.
                    if (UsedColumns.Contains("WeldingCurrentInA") && UsedColumns.Contains("WeldingVoltageInV") && UsedColumns.Contains("TravelSpeedOrRunoutLengthBurnoffTime")) {
                        ContainerUtil.InsertElementIfNew("HeatInputInKJPerCM", UsedColumns);
                    }

                }

                if (splitIntoElectrodeRows == false) {
                    // Marked as the first row of its layer, so all layer-wide columns are drawn
                    // for it.
                    rows.Add(new Tuple<LayerVM, ParameterGroupVM, bool>(layerVM, null, true));
                } else {
                    // WeldingProcessVM is non-null here, because splitIntoElectrodeRows is only
                    // set inside the welding process branch.
                    List<ParameterGroupVM> electricalPVMs = ModelTreeHelper.GetAllParameterGroupVMsByName("ElectricalParameters", layerVM.WeldingProcessVM.ParameterGroupVMs);
                    if (electricalPVMs.Count == 0) {
                        rows.Add(new Tuple<LayerVM, ParameterGroupVM, bool>(layerVM, null, true));
                    } else {
                        bool firstRowOfLayer = true;
                        foreach (var electricalPVM in electricalPVMs) {
                            // The first group always gets a row, and that row carries the
                            // layer-wide columns. A later group gets a row only if any of its four
                            // per-electrode values is visible. Example: three groups where the
                            // second hides all four values give two rows, group 1 marked first and
                            // group 3 not.
                            if (firstRowOfLayer || !ModelTreeHelper.GetParameterVMForName("WeldingCurrent", electricalPVM.ParameterVMs).Hidden
                                || !ModelTreeHelper.GetParameterVMForName("WeldingVoltage", electricalPVM.ParameterVMs).Hidden
                                || !ModelTreeHelper.GetParameterVMForName("CurrentPolarity", electricalPVM.ParameterVMs).Hidden
                                || !ModelTreeHelper.GetParameterVMForName("WireFeedSpeed", electricalPVM.ParameterVMs).Hidden) {
                                rows.Add(new Tuple<LayerVM, ParameterGroupVM, bool>(layerVM, electricalPVM, firstRowOfLayer));
                            }
                            firstRowOfLayer = false;
                        }
                    }
                }
            }

            // Every row may be split across pages. The content count equals the row count, because
            // the title and header are counted separately in NHeaderRows.
            NSplittableRows = rows.Count();
            NContentRows = NSplittableRows;
            InitDone();
        }

        /// <summary>
        /// Collects the visible current-profile and pulse parameters in a fixed order: start
        /// current, upslope, the four pulse values, downslope, end current, then the MSG pulse
        /// parameters. Returns null when none are visible. Init uses that null as its test for the
        /// welding current column, and Generate uses it to decide whether to add and widen the
        /// nested table.
        /// </summary>
        private Grid GenerateNestedWeldingCurrentTable(WeldingProcessVM weldingProcessVM) {
            List<ParameterVM> pulseParameterVMs = new List<ParameterVM>();

            ParameterGroupVM electricalParametersPVM = ModelTreeHelper.FindParameterGroupVMByName("WIGPlasmaCurrentProcess", weldingProcessVM.ParameterGroupVMs);
            ParameterGroupVM pulseParametersPVM = ModelTreeHelper.FindParameterGroupVMByName("PulseParameters", weldingProcessVM.ParameterGroupVMs);
            ParameterGroupVM mSGPulseParametersPVM = ModelTreeHelper.FindParameterGroupVMByName("MSGPulseParameters", weldingProcessVM.ParameterGroupVMs);

            ParameterVM pVM = null;

            // Start current and upslope are listed before the pulse values, and downslope and end
            // current after them, so the table follows the order of the current profile.
            if (electricalParametersPVM != null) {
                pVM = ModelTreeHelper.GetParameterVMForName("StartCurrent", electricalParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("Upslope", electricalParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
            }
            if (pulseParametersPVM != null) {
                pVM = ModelTreeHelper.GetParameterVMForName("PulseCurrentI2", pulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("PulseWidthI1", pulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("PulseWidthI2", pulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("PulseFrequency", pulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
            }
            if (electricalParametersPVM != null) {
                pVM = ModelTreeHelper.GetParameterVMForName("Downslope", electricalParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("EndCurrent", electricalParametersPVM.ParameterVMs);
                if (!pVM.Hidden) {
                    pulseParameterVMs.Add(pVM);
                }
            }
            // The MSG pulse parameters also need a non-blank label, so unlabeled slots are left
            // out even when visible.
            if (mSGPulseParametersPVM != null) {
                pVM = ModelTreeHelper.GetParameterVMForName("MSGPulseParameter1", mSGPulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden && !string.IsNullOrWhiteSpace(pVM.Label)) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("MSGPulseParameter2", mSGPulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden && !string.IsNullOrWhiteSpace(pVM.Label)) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("MSGPulseParameter3", mSGPulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden && !string.IsNullOrWhiteSpace(pVM.Label)) {
                    pulseParameterVMs.Add(pVM);
                }
                pVM = ModelTreeHelper.GetParameterVMForName("MSGPulseParameter4", mSGPulseParametersPVM.ParameterVMs);
                if (!pVM.Hidden && !string.IsNullOrWhiteSpace(pVM.Label)) {
                    pulseParameterVMs.Add(pVM);
                }
            }

            // Returning null instead of an empty grid lets both callers handle "nothing to show"
            // with one null check.
            if (pulseParameterVMs.Count == 0) {
                return null;
            }

            // One row per collected parameter and two columns, label with unit and value, using a
            // border thickness of 0 and the full-grid border type.
            GridTableManager gridMgr = new GridTableManager(this.pageLayoutSettings, new Grid(), pulseParameterVMs.Count, 2, 0, TableBorderType.FullGrid);

            // Gives the label column a 2* star width.
            gridMgr.SetColumWidth(0, "2*");

            // Each parameter fills both cells of its row, label and unit on the left and its
            // centered value on the right.
            for (int i = 0; i < pulseParameterVMs.Count; i++) {
                Cell cell = new Cell(gridMgr.Grid, styleSheet, null);
                cell.CellContent = new ParameterVMLabelUnitTextUC(pulseParameterVMs[i], isPrinting, useDarkFieldHighlightColor);
                cell.StyleTags.Add("NestedTableContent");
                cell.ApplyStyleTags();
                gridMgr[i, 0] = cell;

                cell = new Cell(gridMgr.Grid, styleSheet, null);
                cell.CellContent = new ParameterVMValueTextUC(pulseParameterVMs[i], isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                cell.StyleTags.Add("NestedTableContent");
                cell.ApplyStyleTags();
                gridMgr[i, 1] = cell;
            }

            // add some side margin, so the colored border isn't right at the column border

            gridMgr.Grid.Margin = new Thickness(5);

            return gridMgr.Grid;
        }
    }
}
