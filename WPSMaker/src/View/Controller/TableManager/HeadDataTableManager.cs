/*
 * Builds the page header block as a grid of 2 rows and 3 columns. Column 0 holds the document
 * logo, which spans both rows. Column 1 holds the document title above its designation. Column 2
 * holds a nested grid with the WPS number and revision, above a cell with the page number.
 * Parameters are looked up by name in the header view model. The current and total page counts
 * passed to Generate are the only inputs that change between pages.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.Domain;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    public class HeadDataTableManager : TableManagerBase
    {
        /// <summary>
        /// Provides LogoBitmap for the logo binding and the ParameterVMs for name lookups.
        /// </summary>
        private HeadDataVM headDataVM;

        public HeadDataTableManager(HeadDataVM headDataVM, PageLayoutSettings pageLayoutSettings,
            Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor)
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.headDataVM = headDataVM;
            NHeaderRows = 0;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {
            // The outer grid is addressed as [row, column], with 2 rows and 3 columns.
            GridTableManager gridTableManager = new GridTableManager(pageLayoutSettings, new Grid(), 2, 3, Table.TABLE_BORDER_THICKNESS, TableBorderType.FullGrid);

            // Spalte 1
            gridTableManager.Grid.Margin = new System.Windows.Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            // The logo spans both rows through SetRowSpan, so no cell is placed at [1, 0].
            Cell cell = new Cell(gridTableManager.Grid, styleSheet);
            LogoUC logoUC = new LogoUC();
            Binding logoBinding = new Binding("LogoBitmap");
            logoBinding.Source = headDataVM;
            logoBinding.Mode = BindingMode.TwoWay; // Needed if you wand to do an update the source by drag & drop the logo to the UserControl
            logoUC.SetBinding(LogoUC.LogoBitmapProperty, logoBinding);
            cell.CellContent = logoUC;
            Grid.SetRowSpan(cell, 2);
            gridTableManager[0, 0] = cell;

            // Spalte 2 
            var titleCell = new Cell(gridTableManager.Grid, styleSheet);
            // The title shows only the value control, with no label, and carries the "Title" style
            // tag.
            titleCell.CellContent = new ParameterVMValueTextUC(GetParameterVMforName("WPSDocumentTitle"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            titleCell.StyleTags.Add("Title");
            titleCell.ApplyStyleTags();
            gridTableManager[0, 1] = titleCell;

            var cellWPSTitle = new Cell(gridTableManager.Grid, styleSheet);
            cellWPSTitle.CellContent = new ParameterVMValueTextUC(GetParameterVMforName("Designation"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            cellWPSTitle.StyleTags.Add("DocumentDesignation");
            cellWPSTitle.ApplyStyleTags();
            gridTableManager[1, 1] = cellWPSTitle;

            // Spalte 3 Zeile 1
            GridTableManager gridTableManagerWPSNoRevision = new GridTableManager(pageLayoutSettings, new Grid(), 2, 2, 0, TableBorderType.FullGrid);

            var cellWPSNoDesc = new Cell(gridTableManagerWPSNoRevision.Grid, styleSheet);
            // One ParameterVM backs both the label and the value of the WPS number, and the
            // revision below works the same way.
            cellWPSNoDesc.CellContent = new ParameterVMLabelTextUC(GetParameterVMforName("WPSNumber"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            cellWPSNoDesc.StyleTags.Add("Designation");
            cellWPSNoDesc.ApplyStyleTags();
            gridTableManagerWPSNoRevision[0, 0] = cellWPSNoDesc;

            var cellWPSNo = new Cell(gridTableManagerWPSNoRevision.Grid, styleSheet);
            cellWPSNo.CellContent = new ParameterVMValueTextUC(GetParameterVMforName("WPSNumber"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            cellWPSNo.StyleTags.Add("Value");
            cellWPSNo.ApplyStyleTags();
            gridTableManagerWPSNoRevision[1, 0] = cellWPSNo;

            var cellRevisionDesc = new Cell(gridTableManagerWPSNoRevision.Grid, styleSheet);
            cellRevisionDesc.CellContent = new ParameterVMLabelTextUC(GetParameterVMforName("Revision"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            cellRevisionDesc.StyleTags.Add("Designation");
            cellRevisionDesc.ApplyStyleTags();
            gridTableManagerWPSNoRevision[0, 1] = cellRevisionDesc;

            var cellRevision = new Cell(gridTableManagerWPSNoRevision.Grid, styleSheet);
            cellRevision.CellContent = new ParameterVMValueTextUC(GetParameterVMforName("Revision"), isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
            cellRevision.StyleTags.Add("Value");
            cellRevision.ApplyStyleTags();
            gridTableManagerWPSNoRevision[1, 1] = cellRevision;

            var cellWPSNoRevision = new Cell(gridTableManager.Grid, styleSheet);
            cellWPSNoRevision.CellContent = gridTableManagerWPSNoRevision.Grid;
            gridTableManager[0, 2] = cellWPSNoRevision;

            // Spalte 3 Zeile 2
            GridTableManager gridTableManagerPageNumber = new GridTableManager(pageLayoutSettings, new Grid(), 1, 2, 0, TableBorderType.FullGrid);
            var cellPageNumber = new Cell(gridTableManagerPageNumber.Grid, styleSheet);
            try
            {
                // The localized format string takes the current page as argument 0 and the total
                // as argument 1. Both default to 0 when Generate is called without them.
                cellPageNumber.CellContent = new HeaderTextBlock(string.Format(WPSCommon.Util.Localization.DocumentLocalizer.Instance.LocalizeWithHypenInfo("PageXFromYFormatString"), currentPageNr, totalPages));
            }
            catch (FormatException)
            {
            }
            cellPageNumber.StyleTags.Add("LeftAlignedTableContent");
            cellPageNumber.ApplyStyleTags();
            gridTableManagerPageNumber[0, 1] = cellPageNumber;

            var cellPageNo = new Cell(gridTableManager.Grid, styleSheet);
            cellPageNo.CellContent = gridTableManagerPageNumber.Grid;
            gridTableManager[1, 2] = cellPageNo;

            return gridTableManager.Grid;
        }

        public override void Init()
        {
            NSplittableRows = 0;
            NContentRows = 2;

            InitDone();
        }

        private ParameterVM GetParameterVMforName(string name)
        {
            return ModelTreeHelper.GetParameterVMForName(name, headDataVM.ParameterVMs);
        }
    }
}
