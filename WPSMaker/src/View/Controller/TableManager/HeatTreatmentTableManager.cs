/*
 * Builds a heat treatment table with a fixed layout: up to seven named parameters from one heat
 * treatment view model, placed two per row across four rows. Init decides which parameter goes
 * where and sets the row counts, so it must run before Generate. Generate draws a title row and
 * then, for each requested row, two cells that each hold a nested grid of label, value and unit.
 * When the process type is hidden the table has no rows and Generate returns null.
 */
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

namespace WPSMaker.View.Controller.TableManager
{
    /// <summary>
    /// This is not a generic table in the sense that it has tags on all cells,
    /// BindingPaths for know cells and such things. This table is not used to show / edit a mapped
    /// class, which makes it not a "generic table" in that sense.
    /// </summary>
    public class HeatTreatmentTableManager : TableManagerBase
    {

        /// <summary>
        /// Contains the necessary information for this table that comes from
        /// the model.
        /// </summary>
        private HeatTreatmentDataVM heatTreatmentDataVM;

        /// <summary>
        /// Each inner list is one table row holding at most two parameters, one per column; a null
        /// or missing entry becomes an empty cell.
        /// </summary>
        private List<List<ParameterVM>> rows;

        public HeatTreatmentTableManager(
            HeatTreatmentDataVM heatTreatmentDataVM,
            PageLayoutSettings pageLayoutSettings,
            Dictionary<string, List<StyleInstruction>> styleSheet,
            bool isPrinting,
            bool useDarkFieldHighlightColor
            ) : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.heatTreatmentDataVM = heatTreatmentDataVM;
            // The only header row is the title, which matches the hard-coded +1 offsets in
            // Generate.
            this.NHeaderRows = 1;            
        }

        /// <summary>
        /// Develops the table for the given rows.
        /// </summary>
        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {

            // rows is empty when Init found the process type hidden, and then no table is drawn at
            // all.
            if (rows.Count == 0)
            {
                return null;
            }

            // The table always has two columns, each holding one parameter.
            GridTableManager gridTableManager = new GridTableManager(
                                                                    pageLayoutSettings,
                                                                    new Grid(),
                                                                    (toRowIdx - fromRowIdx) + 1,
                                                                    2,
                                                                    Table.TABLE_BORDER_THICKNESS,
                                                                    TableBorderType.ColumnsWithoutTitle
                                                                    );

            Cell cell = new Cell(
                            gridTableManager.Grid,
                            styleSheet,
                            new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("HeatTreatment"))
                            );
            // The title spans both columns of the single header row.
            Grid.SetColumnSpan(cell, 2);

            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            gridTableManager[0, 0] = cell;
            int j = 0;
            // fromRowIdx is inclusive and toRowIdx exclusive; j is the row within the slice,
            // shifted by one for the title, so rows 2 to 4 land in grid rows 1 and 2.
            for (int i = fromRowIdx; i < toRowIdx; i++)
            {
                
                for (int k = 0; k < 2; k++)
                {
                    cell = new Cell(gridTableManager.Grid, styleSheet, null);
                    // These checks keep out-of-range or absent entries from throwing: the last row
                    // has only one parameter, and any null entry is skipped, so those positions
                    // get an empty cell.
                    if ((i < rows.Count) &&
                        (rows[i] != null) &&
                        (k < rows[i].Count) &&
                        (rows[i][k] != null))
                    {

                        // A nested 1×3 grid with zero border thickness puts the label, value and
                        // unit side by side inside one outer cell.
                        GridTableManager gridTableManager2 = new GridTableManager(
                                                                pageLayoutSettings,
                                                                new Grid(),
                                                                1,
                                                                3,
                                                                0.0,
                                                                TableBorderType.FullGrid
                                                                );

                        Cell cell1 = new Cell(
                            gridTableManager2.Grid,
                            styleSheet,
                            new ParameterVMLabelTextUC(
                                                        rows[i][k], 
                                                        isPrinting, 
                                                        useDarkFieldHighlightColor,
                                                        TextAlignment.Center
                            ));
                        cell1.StyleTags.Add("LeftAlignedTableContent");
                        cell1.ApplyStyleTags();
                        gridTableManager2[0, 0] = cell1;

                        Cell cell2 = new Cell(
                            gridTableManager2.Grid,
                            styleSheet,
                            new ParameterVMValueTextUC(
                                                        rows[i][k], 
                                                        isPrinting, 
                                                        useDarkFieldHighlightColor,
                                                        TextAlignment.Center
                            ));
                        cell2.StyleTags.Add("LeftAlignedTableContent");
                        cell2.ApplyStyleTags();
                        gridTableManager2[0, 1] = cell2;

                        Cell cell3 = new Cell(
                            gridTableManager2.Grid,
                            styleSheet,
                            new ParameterVMUnitTextUC(
                                                        rows[i][k], 
                                                        isPrinting, 
                                                        useDarkFieldHighlightColor,
                                                        TextAlignment.Center
                            ));
                        cell3.StyleTags.Add("LeftAlignedTableContent");
                        cell3.ApplyStyleTags();
                        gridTableManager2[0, 2] = cell3;

                        cell.CellContent = gridTableManager2.Grid;
                    }
                    // The outer cell is placed whether or not it got the nested grid, so every row
                    // has both columns.
                    gridTableManager[j + 1, k] = cell;
                }
                j++;
            }

            gridTableManager.Grid.Margin = new Thickness(0.0, 0.0, 0.0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            return gridTableManager.Grid;
        }

        /// <summary>
        /// Does the initialization on all columns and rows. 
        /// </summary>
        public override void Init()
        {
            HeatTreatmentDataVM htvm = heatTreatmentDataVM;
            ParameterVM processType =
                                    ModelTreeHelper.GetParameterVMForName("ProcessType", htvm.ParameterVMs);
            rows = new List<List<ParameterVM>>();
            // Only the process type's visibility decides whether the table exists; the other
            // parameters are added even if they are hidden.
            if (!processType.Hidden)
            {
                // Four rows: (ProcessType, HoldTime), (HeatingMethod, CoolingMethod),
                // (HeatingRate, CoolingRate), and HoldTemperature alone in the last row.
                for (int i = 0; i < 4; i++)
                {
                    rows.Add(new List<ParameterVM>());
                }
                rows[0].Add(processType);
                rows[0].Add(ModelTreeHelper.GetParameterVMForName("HoldTime", htvm.ParameterVMs));
                rows[1].Add(ModelTreeHelper.GetParameterVMForName("HeatingMethod", htvm.ParameterVMs));
                rows[1].Add(ModelTreeHelper.GetParameterVMForName("CoolingMethod", htvm.ParameterVMs));
                rows[2].Add(ModelTreeHelper.GetParameterVMForName("HeatingRate", htvm.ParameterVMs));
                rows[2].Add(ModelTreeHelper.GetParameterVMForName("CoolingRate", htvm.ParameterVMs));
                rows[3].Add(ModelTreeHelper.GetParameterVMForName("HoldTemperature", htvm.ParameterVMs));
            }

            // Every row counts as splittable, and when the process type is hidden both counts are
            // zero.
            NSplittableRows = rows.Count;
            NContentRows = NSplittableRows;
            InitDone();
        }

    }
}
