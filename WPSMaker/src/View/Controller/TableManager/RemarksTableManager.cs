/*
 * Builds the remarks table: a title row over one cell holding an editable rich-text view of the
 * remarks. Init turns the remarks' Hidden flag into a content row count of one or zero, and
 * Generate returns null when that count is zero. Generate ignores the row range it is given and
 * always draws the whole table as one unit.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Editor;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    public class RemarksTableManager : TableManagerBase
    {
        /// <summary>
        /// Contains the necessary information for this table that 
        /// comes from the model.         
        /// </summary>
        private RemarksVM remarksVM;

        public RemarksTableManager(
            RemarksVM remarksVM, 
            PageLayoutSettings pageLayoutSettings, 
            Dictionary<string, List<StyleInstruction>> styleSheet,
            bool isPrinting,
            bool useDarkFieldHighlightColor)
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.remarksVM = remarksVM;
            // The title is the only header row.
            this.NHeaderRows = 1;
        }

        /// <summary>
        /// Develops the table for the given rows.
        /// </summary>
        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {
            

            // This checks the count stored by Init, not the current Hidden flag, so a change in
            // visibility takes effect only after Init runs again.
            if (NContentRows == 0)
            {
                return null;
            }

            // The grid is always two rows by one column, title and remarks, whatever fromRowIdx
            // and toRowIdx are.
            GridTableManager gridTableManager = new GridTableManager(
                                                                    pageLayoutSettings,
                                                                    new Grid(),
                                                                    2,
                                                                    1,
                                                                    Table.TABLE_BORDER_THICKNESS,
                                                                    TableBorderType.ColumnsWithoutTitle
                                                                    );

            Cell cell = new Cell(
                            gridTableManager.Grid,
                            styleSheet,
                            new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("Remarks"))
                            );

            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            gridTableManager[0, 0] = cell;

            RemarksRichTextUC remarksUC = new RemarksRichTextUC(remarksVM, isPrinting, useDarkFieldHighlightColor);
            // The editor provider gets both the view model and the control it edits.
            remarksUC.EditorProvider = new RemarksRichTextEditorUCProvider(remarksVM, remarksUC);
            cell = new Cell(gridTableManager.Grid, styleSheet, remarksUC);
            cell.StyleTags.Add("TableContent");
            cell.ApplyStyleTags();
            gridTableManager[1, 0] = cell;

            gridTableManager.Grid.Margin = new Thickness(0.0, 0.0, 0.0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);
            
            return gridTableManager.Grid;
        }

        /// <summary>
        /// Does the initialization on all columns and rows.
        /// </summary>
        public override void Init()
        {
            // A visible remarks section is one content row; a hidden one is none, which makes
            // Generate return null.
            if (!remarksVM.Hidden)
            {
                NContentRows = 1;
            }
            else
            {
                NContentRows = 0;
            }
            
            // The remarks row is not counted as splittable, unlike the row-based tables that set
            // both counts to the same value.
            NSplittableRows = 0;
            InitDone();
        }
    }
}
