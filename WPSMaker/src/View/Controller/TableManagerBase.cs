using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using WPSMaker.Domain;
using WPSMaker.View.Styling.StyleInstruction;

namespace WPSMaker.View.Controller
{
    /// <summary>
    /// Base of the table managers. Init decides the rows and columns of a table, Generate builds
    /// the grid of a slice of its content rows, and ComputeSplittRowIndex tells the PagesManager
    /// how many of the rows left fit on a page.
    /// </summary>
    public abstract class TableManagerBase
    {
        protected PageLayoutSettings pageLayoutSettings;
        protected Dictionary<string, List<StyleInstruction>> styleSheet;
        protected bool isPrinting;
        protected bool useDarkFieldHighlightColor;

        private bool initDone;

        public TableManagerBase(PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet,
            bool isPrinting, bool useDarkFieldHighlightColor)
        {
            this.pageLayoutSettings = pageLayoutSettings;
            this.styleSheet = styleSheet;
            this.isPrinting = isPrinting;
            this.useDarkFieldHighlightColor = useDarkFieldHighlightColor;
        }

        /// <summary>
        /// Title and column header rows, which every slice of the table repeats.
        /// </summary>
        public int NHeaderRows { get; protected set; }

        /// <summary>
        /// Zero keeps the table whole: it goes onto one page or, if it does not fit, onto the
        /// next.
        /// </summary>
        public int NSplittableRows { get; protected set; }

        /// <summary>
        /// Zero means the table shows nothing and no page gets any part of it.
        /// </summary>
        public int NContentRows { get; protected set; }

        /// <summary>
        /// Every column the table knows, in the order they are shown.
        /// </summary>
        protected List<Tuple<string, bool>> ColumnOrder { get; set; }

        /// <summary>
        /// The columns some row shows; SortUsedColumns puts them in ColumnOrder sequence.
        /// </summary>
        protected List<string> UsedColumns { get; set; }

        public abstract Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0);

        public abstract void Init();

        /// <summary>
        /// Returns the index of the first content row that does not fit into freeHeight when the
        /// table starts at contentStartIdx; NContentRows when all rows left fit. Returns -1 when
        /// nothing is to be placed here: the table has no content rows left, or not even its first
        /// part fits (one row, or the whole table when it can't be split), so it goes to a new
        /// page. The slices are laid out on the page itself to measure them.
        /// </summary>
        public int ComputeSplittRowIndex(int contentStartIdx, WpsDocumentPageV page, double freeHeight)
        {
            if (!initDone)
            {
                throw new InvalidOperationException("Init must run before the table is laid out.");
            }

            if (contentStartIdx >= NContentRows)
            {
                return -1;
            }

            if (Fits(contentStartIdx, NContentRows, page, freeHeight))
            {
                return NContentRows;
            }

            if (NSplittableRows == 0)
            {
                return -1;
            }

            // The table grows with every row, so the last fitting end row is searched by halving.
            int splitIdx = -1;
            int low = contentStartIdx + 1;
            int high = NContentRows - 1;
            while (low <= high)
            {
                int mid = (low + high) / 2;
                if (Fits(contentStartIdx, mid, page, freeHeight))
                {
                    splitIdx = mid;
                    low = mid + 1;
                }
                else
                {
                    high = mid - 1;
                }
            }
            return splitIdx;
        }

        /// <summary>
        /// A table with no content rows has nothing left; -1 means the rows from the last start
        /// did not fit and still wait for a page.
        /// </summary>
        public bool IsContentLeft(int splitIdx)
        {
            if (NContentRows == 0)
            {
                return false;
            }
            return splitIdx == -1 || splitIdx < NContentRows;
        }

        protected void InitDone()
        {
            initDone = true;
        }

        /// <summary>
        /// Columns missing from ColumnOrder keep their place after the known ones.
        /// </summary>
        protected void SortUsedColumns()
        {
            if (ColumnOrder == null || UsedColumns == null)
            {
                return;
            }
            List<string> order = ColumnOrder.Select(c => c.Item1).ToList();
            UsedColumns = UsedColumns
                .Select((column, idx) => new { column, idx })
                .OrderBy(c => order.Contains(c.column) ? order.IndexOf(c.column) : order.Count + c.idx)
                .Select(c => c.column)
                .ToList();
        }

        private bool Fits(int fromRowIdx, int toRowIdx, WpsDocumentPageV page, double freeHeight)
        {
            Grid table = Generate(fromRowIdx, toRowIdx);
            if (table == null)
            {
                return true;
            }

            StackPanel pageContent = (StackPanel)page.GridContentArea.Children[0];
            pageContent.Children.Add(table);
            page.UpdateLayout();
            // The bottom margin only keeps the next table apart, so it may reach past the page.
            double height = table.Margin.Top + table.ActualHeight;
            pageContent.Children.Remove(table);
            return height <= freeHeight;
        }
    }
}
