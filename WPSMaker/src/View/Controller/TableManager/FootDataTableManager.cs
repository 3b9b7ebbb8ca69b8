/*
 * Builds the two-row, three-column footer block of the document page. Six footer parameters are
 * looked up by name in the footer view model's parameter list. Each one becomes a nested grid that
 * holds its label on the left and its value on the right. Generate ignores its row and page
 * arguments, so the block always comes out whole, and Init declares it as two fixed rows.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.Domain;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    public class FootDataTableManager : TableManagerBase
    {
        /// <summary>
        /// Source of the ParameterVMs that GetParameterVMforName searches; it is set once in the
        /// constructor.
        /// </summary>
        private FootDataVM footDataVM;

        public FootDataTableManager(FootDataVM footDataVM, PageLayoutSettings pageLayoutSettings,
            Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor)
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.footDataVM = footDataVM;
            // The footer has no repeated header rows.
            NHeaderRows = 0;
        }

        public override Grid Generate(int fromRowIdx = 0, int toRowIdx = -1, int currentPageNr = 0, int totalPages = 0)
        {
            // The outer grid has 2 rows and 3 columns, and its indexer is addressed as [row,
            // column].
            GridTableManager gridTableManager = new GridTableManager(pageLayoutSettings, new Grid(), 2, 3, Table.TABLE_BORDER_THICKNESS, TableBorderType.FullGrid);
            // The list order decides the placement. Index i goes to column i / 2 and row i % 2, so
            // index 2 ("FooterApprovedDate") lands at row 0, column 1, above its signature at row
            // 1.
            List<string> parameterNames = new List<string>();
            parameterNames.Add("FooterCreatedDate");
            parameterNames.Add("FooterCreatedSignature");
            parameterNames.Add("FooterApprovedDate");
            parameterNames.Add("FooterApprovedSignature");
            parameterNames.Add("FooterReleasedDate");
            parameterNames.Add("FooterReleasedSignature");

            int idx = 0;
            // Six names fill three columns of two rows, so nSigns picks the column and nRows the
            // row. Adding a seventh name is skipped by the idx check unless the grid and loop
            // bounds grow.
            for (int nSigns = 0; nSigns < 3; nSigns++)
            {
                for (int nRows = 0; nRows < 2; nRows++)
                {
                    if (idx < parameterNames.Count)
                    {
                        // The same ParameterVM feeds both the label control and the value control
                        // below.
                        ParameterVM parameter = GetParameterVMforName(parameterNames[idx]);
                        idx++;

                        // The inner grid has 1 row, 2 columns and no border thickness, so only the
                        // outer full grid draws the lines.
                        GridTableManager gridTableManagerCell = new GridTableManager(pageLayoutSettings, new Grid(), 1, 2, 0, TableBorderType.FullGrid);

                        var valueLabel = new Cell(gridTableManagerCell.Grid, styleSheet);
                        valueLabel.CellContent = new ParameterVMLabelTextUC(parameter, isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
                        valueLabel.StyleTags.Add("Designation");
                        valueLabel.ApplyStyleTags();
                        // The label goes to column 0 and the value to column 1.
                        gridTableManagerCell[0, 0] = valueLabel;

                        var value = new Cell(gridTableManagerCell.Grid, styleSheet);
                        value.CellContent = new ParameterVMValueTextUC(parameter, isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
                        value.StyleTags.Add("Value");
                        value.ApplyStyleTags();
                        gridTableManagerCell[0, 1] = value;

                        // The nested grid is wrapped in a Cell of the outer grid so that it can
                        // sit in one outer slot.
                        Cell gridTableManagerCellTab = new Cell(gridTableManager.Grid, styleSheet);
                        gridTableManagerCellTab.CellContent = gridTableManagerCell.Grid;
                        gridTableManager[nRows, nSigns] = gridTableManagerCellTab;
                    }
                }
            }

            return gridTableManager.Grid;
        }

        public override void Init()
        {
            // No row can be split across pages, and the two content rows match the two grid rows.
            NSplittableRows = 0;
            NContentRows = 2;

            InitDone();
        }

        private ParameterVM GetParameterVMforName(string name)
        {
            return ModelTreeHelper.GetParameterVMForName(name, footDataVM.ParameterVMs);
        }
    }
}
