/*
 * Turns a list of welding layers into a paged table of further process details. Each layer adds
 * one row per visible parameter from its plasma gas, GMAW, tungsten electrode, SAW flux and gas
 * welding groups, or a single bare row when it only has a visible weaving type. Init must run
 * before Generate: it fills the row list, decides whether the Parameter and Value columns exist,
 * and reports the row counts through the base class. Generate then draws any slice of those rows
 * as a WPF Grid under a title row and a column header row. Layer-level values (pass number and
 * weaving type) appear only on each layer's first row, so a layer's rows read as one block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Data;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.View.Editor;
using System.Windows;
using WPSCommon.Util.Localization;
using WPSMaker.Util;
using WPSMaker.Domain;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    /// <summary>
    /// Rows and UsedColumns are built once in Init and then read by index in Generate, so they are
    /// the state shared between the two calls.
    /// </summary>
    public class FurtherInformationTableManager : TableManagerBase
    {
        /// <summary>
        /// Contains the VMs that between them have the information to be 
        /// communicated by this table.
        /// </summary>
        private IList<LayerVM> layerVMs;

        /// <summary>
        /// Used only for the gas value cells in Generate, which also need the layer's welding
        /// process.
        /// </summary>
        private DocumentSettings documentSettings;

        /// <summary>
        /// Whether the parameter and value columns are used.
        /// </summary>
        private bool parameterColUsed;

        /// <summary>
        /// The rows.
        /// </summary>
        private List<Tuple<LayerVM, ParameterVM, bool>> rows;

        /// <summary>
        /// Only stores its inputs; no rows or columns exist until Init runs.
        /// </summary>
        public FurtherInformationTableManager(
            IList<LayerVM> layerVMs, 
            DocumentSettings documentSettings,
            PageLayoutSettings pageLayoutSettings, 
            Dictionary<string, List<StyleInstruction>> styleSheet,
            bool isPrinting,
            bool useDarkFieldHighlightColor

            )
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.layerVMs = layerVMs;
            this.documentSettings = documentSettings;
            // Two header rows, the localized table title and the row of column names, which is why
            // content cells start at grid row 2.
            this.NHeaderRows = 2;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {
            // UsedColumns is put in order before any index into it is taken, so the header loop
            // and the content loop place each column at the same position.
            SortUsedColumns();


            // No layer produced a row, so no table is drawn and callers get null instead of an
            // empty grid; rows is created by Init, so calling Generate before Init throws here.
            if (rows.Count == 0)
            {
                return null;
            }

            // The grid holds the header rows plus the requested content rows.
            GridTableManager gridTableManager = new GridTableManager(
                                                                    pageLayoutSettings,
                                                                    new Grid(),
                                                                    (toRowIdx - fromRowIdx) + NHeaderRows,
                                                                    UsedColumns.Count,
                                                                    Table.TABLE_BORDER_THICKNESS,
                                                                    TableBorderType.HeaderAndColumnsWithoutTitle
                                                                    );

            // First we add the table heading
            Cell cell = new Cell(
                            gridTableManager.Grid,
                            styleSheet,
                            new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("FurtherInformation"))
                            );
            // The title spans only the first two columns, whether the table has two or four.
            Grid.SetColumnSpan(cell, 2);

            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            gridTableManager[0, 0] = cell;

            // Then add the column headers
            for (int i = 0; i < UsedColumns.Count; i++)
            {
                cell = new Cell(
                            gridTableManager.Grid,
                            styleSheet,
                            new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo(UsedColumns[i]))
                            );

                cell.StyleTags.Add("TableHeader");
                cell.ApplyStyleTags();
                // Column names are localization keys, so the same strings give the header text and
                // choose each cell's content below.
                gridTableManager[1, i] = cell;
            }

            // Then add the content
            int j = 0;
            // fromRowIdx is inclusive and toRowIdx exclusive, and both index rows directly, so
            // they must lie within 0..rows.Count; j restarts at 0 for each slice, so for example
            // rows 3 to 7 fill grid rows 2 to 5 under the two headers.
            for (int i = fromRowIdx; i < toRowIdx; i++)
            {
                LayerVM layerVM = rows[i].Item1;
                ParameterVM parameterVM = rows[i].Item2;
                // first marks a layer's opening row and decides whether the layer-level PassFromTo
                // and WeavingType cells get content.
                bool first = rows[i].Item3;

                for (int k = 0; k < UsedColumns.Count; k++)
                {
                    string columnName = UsedColumns[k];
                    cell = new Cell(gridTableManager.Grid, styleSheet, null);
                    // The pass column shows the layer's own TestPassNumber parameter, looked up
                    // among the layer's parameters rather than taken from the row.
                    if (first && columnName == "PassFromTo")
                    {
                        cell.CellContent = new ParameterVMValueTextUC(
                                                                     ModelTreeHelper.GetParameterVMForName(
                                                                                            "TestPassNumber",
                                                                                            layerVM.ParameterVMs
                                                                                                            ),
                                                                     isPrinting,
                                                                     useDarkFieldHighlightColor,
                                                                     TextAlignment.Center);
                        cell.StyleTags.Add("TableContent");
                        cell.ApplyStyleTags();
                        gridTableManager[j + 2, k] = cell;
                    }
                    else if (columnName == "Parameter" && parameterVM != null)
                    {
                        // Label and unit of the row's parameter share one control; rows with a
                        // null parameter (layers with only a weaving type) fall through to an
                        // empty cell.
                        cell.CellContent = new ParameterVMLabelUnitTextUC(
                                                                        parameterVM, 
                                                                        isPrinting, 
                                                                        useDarkFieldHighlightColor);
                        cell.StyleTags.Add("LeftAlignedTableContent");
                        cell.ApplyStyleTags();
                        gridTableManager[j + 2, k] = cell;
                    }
                    else if (columnName == "Value" && parameterVM != null)
                    {
                        
                        // Tungsten electrode values get a plain text control bound to the
                        // parameter's Value property and a dedicated editor provider instead of
                        // the usual value control.
                        if (parameterVM.TypeEquals("TungstenElectrode"))
                        {
                            SimpleTextUC parameterTextUC = 
                                new SimpleTextUC(isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                            parameterTextUC.SetBinding(SimpleTextUC.TextProperty, new Binding()
                            {
                                Source = parameterVM,
                                Path = new PropertyPath("Value")
                            });
                            parameterTextUC.EditorProvider = 
                                new TungstenElectrodeEditorUCProvider(parameterVM, parameterTextUC);
                            cell.CellContent = parameterTextUC;
                        }
                        else if (parameterVM.TypeEquals("Gas"))
                        {
                            // Gas values need the layer's welding process and the document
                            // settings as well as the parameter.
                            cell.CellContent = new ParameterVMGasMetalTextUC(parameterVM, layerVM.WeldingProcessVM, documentSettings, isPrinting, useDarkFieldHighlightColor, TextAlignment.Center);
                        }
                        else
                        {
                            cell.CellContent = new ParameterVMValueTextUC(
                                                                    parameterVM, 
                                                                    isPrinting, 
                                                                    useDarkFieldHighlightColor, 
                                                                    TextAlignment.Center);
                        }
                        cell.StyleTags.Add("LeftAlignedTableContent");
                        cell.ApplyStyleTags();
                        gridTableManager[j + 2, k] = cell;
                    }
                    else if (first && columnName == "WeavingType")
                    {
                        // Like the pass column, the weaving type is read from the layer and drawn
                        // only on the layer's first row.
                        cell.CellContent = new ParameterVMValueTextUC( 
                                                                    ModelTreeHelper.GetParameterVMForName(
                                                                                            "WeavingType",
                                                                                            layerVM.ParameterVMs
                                                                                                            ),
                                                                    isPrinting,
                                                                    useDarkFieldHighlightColor,
                                                                    TextAlignment.Center);
                        cell.StyleTags.Add("TableContent");
                        cell.ApplyStyleTags();
                        gridTableManager[j + 2, k] = cell;
                    }
                    else
                    {
                        // Every other case still gets a styled but empty cell: PassFromTo and
                        // WeavingType on a layer's later rows, and Parameter and Value on rows
                        // without a parameter.
                        cell.StyleTags.Add("TableContent");
                        cell.ApplyStyleTags();
                        gridTableManager[j + 2, k] = cell;
                    }                    
                }
                j++;
            }

            // The bottom margin separates this table from whatever is stacked below it.
            gridTableManager.Grid.Margin = new Thickness(0.0, 0.0, 0.0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return gridTableManager.Grid;
        }

        /// <summary>
        /// Does the initialization on all columns and rows. The result is a complete list of rows,
        /// ready for sorting.
        /// </summary>
        public override void Init()
        {

            // ColumnOrder names every column the table can show, in the order PassFromTo,
            // Parameter, Value, WeavingType; UsedColumns below holds a subset of these names.
            ColumnOrder = new List<Tuple<string, bool>>()
            {
                new Tuple<string, bool>("PassFromTo", false),
                new Tuple<string, bool>("Parameter", false),
                new Tuple<string, bool>("Value", false),
                new Tuple<string, bool>("WeavingType", false),
            };


            // rows is rebuilt from scratch on each Init; each entry is (layer, parameter or null,
            // whether it is the layer's first row).
            rows = new List<Tuple<LayerVM, ParameterVM, bool>>();
            // We use the VMs to work with the model. 
            foreach (LayerVM layerVM in layerVMs)
            {

                // A layer without a welding process contributes no parameters and goes straight to
                // the weaving-type check.
                List<ParameterVM> parameterVMs = new List<ParameterVM>();
                if (layerVM.WeldingProcessVM != null)
                {
                    WeldingProcessVM weldingProcessVM = layerVM.WeldingProcessVM;
                    // Find the relevant ParameterGroups
                    ParameterGroupVM plasmaGasGroupVM =
                        ModelTreeHelper.FindParameterGroupVMByName("PlasmaGas", weldingProcessVM.ParameterGroupVMs);
                    ParameterGroupVM gmawParameters =
                        ModelTreeHelper.FindParameterGroupVMByName("GMAWParameters", weldingProcessVM.ParameterGroupVMs);
                    ParameterGroupVM tungstenElectordeGroupVM =
                        ModelTreeHelper.FindParameterGroupVMByName(
                                                                "TungstenElectrode", weldingProcessVM.ParameterGroupVMs);
                    ParameterGroupVM sawFluxGroupVM =
                        ModelTreeHelper.FindParameterGroupVMByName(
                                                                "SAWFlux", weldingProcessVM.ParameterGroupVMs);
                    ParameterGroupVM gasWeldingGroupVM =
                        ModelTreeHelper.FindParameterGroupVMByName(
                                                                "GasWelding", weldingProcessVM.ParameterGroupVMs);

                    // Then add all the ParameterVMs from PlasmaGas, GmawParameters and
                    // TungstenElectrode, gathered from the model VMs.
                    if (plasmaGasGroupVM != null)
                    {
                        // Group order fixes row order within a layer: plasma gas, GMAW, tungsten
                        // electrode, SAW tip-to-work distance, then gas welding, and a missing
                        // group is skipped.
                        parameterVMs.AddRange(plasmaGasGroupVM.ParameterVMs);
                    }
                    if (gmawParameters != null)
                    {
                        parameterVMs.AddRange(gmawParameters.ParameterVMs);
                    }
                    if (tungstenElectordeGroupVM != null)
                    {
                        parameterVMs.AddRange(tungstenElectordeGroupVM.ParameterVMs);
                    }
                    if (sawFluxGroupVM != null)
                    {
                        // From the SAW flux group only the tip-to-work distance is taken, not the
                        // whole group.
                        parameterVMs.Add(ModelTreeHelper.GetParameterVMForName(
                                                                "SAWTipToWorkDistance", sawFluxGroupVM.ParameterVMs)
                                        );
                    }
                    if (gasWeldingGroupVM != null)
                    {
                        parameterVMs.AddRange(gasWeldingGroupVM.ParameterVMs);
                    }
                }

                // Add the rows that we need, taking hidden parameters into account.
                List<ParameterVM> notHiddenParameters = new List<ParameterVM>();
                // Hidden parameters are dropped before rows are made, so they never take up a
                // table row.
                parameterVMs.ForEach(
                        pvm => {
                            if (!pvm.Hidden)
                            {
                                notHiddenParameters.Add(pvm);
                            }
                        }
                        );
                // With no visible parameters the layer still gets one row with a null parameter if
                // its weaving type is visible; otherwise the layer is left out of the table.
                if (notHiddenParameters.Count == 0)
                {
                    if (!ModelTreeHelper.GetParameterVMForName("WeavingType", layerVM.ParameterVMs).Hidden)
                    {
                        rows.Add(new Tuple<LayerVM, ParameterVM, bool>(layerVM, null, true));
                    }
                }
                else
                {
                    // For example, three visible parameters give (layer, p0, true), (layer, p1,
                    // false) and (layer, p2, false); only the first carries the pass and weaving
                    // cells.
                    rows.Add(new Tuple<LayerVM, ParameterVM, bool>(layerVM, notHiddenParameters[0], true));
                    for (int i = 1; i < notHiddenParameters.Count; i++)
                    {
                        rows.Add(new Tuple<LayerVM, ParameterVM, bool>(layerVM, notHiddenParameters[i], false));
                    }
                    // One layer with a visible parameter is enough to add the Parameter and Value
                    // columns to the whole table.
                    parameterColUsed = true;
                }
            }

            // PassFromTo and WeavingType are always used, and Parameter and Value only when
            // parameterColUsed is true, so the table has either two or four columns.
            UsedColumns = new List<string>();
            UsedColumns.Add("PassFromTo");
            if (parameterColUsed)
            {
                UsedColumns.Add("Parameter");
                UsedColumns.Add("Value");
            }
            UsedColumns.Add("WeavingType");

            // Every row counts as splittable, so the splittable and content counts both equal the
            // row count; both are set before InitDone is called.
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            InitDone();
        }
    }
}
