/*
 * Wraps a WPF Grid as a fixed-size table addressed by row and column. The constructor creates the
 * row and column definitions up front and limits each row to half the printable page height. The
 * indexer places an element at a cell, replacing any element already there and passing the table's
 * border settings on to Cell instances. Width and height strings use the GridLengthConverter
 * syntax.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Domain;

namespace WPSMaker.View.Controller.Util {
    public class GridTableManager {
        private double borderThickness;
        private int columnCount;
        private GridLengthConverter gridLengthConverter;
        private PageLayoutSettings PageLayout;
        private int rowCount;
        private TableBorderType tableBorderType;

        public GridTableManager(
            PageLayoutSettings PageLayout, Grid newGrid, int rowCount, int columnCount,
            double borderThickness = 0,
            TableBorderType tableBorderType = TableBorderType.FullGrid) {
            this.PageLayout = PageLayout;
            Grid = newGrid;
            this.rowCount = rowCount;
            this.columnCount = columnCount;
            this.borderThickness = borderThickness;
            this.tableBorderType = tableBorderType;

            gridLengthConverter = new GridLengthConverter();
            // For example, a height of 1100 with margins of 50 and 50 gives a maximum row height
            // of 500, so one row can never take more than half the printable height.
            var MaximumRowHeight = 0.5 * (PageLayout.BoundsHeight - PageLayout.MarginTop - PageLayout.MarginBottom);
            for (var i = 0; i < rowCount; i++) {
                var rowDefinition = new RowDefinition();
                rowDefinition.MaxHeight = MaximumRowHeight;
                Grid.RowDefinitions.Add(rowDefinition);
            }

            for (var i = 0; i < columnCount; i++) {
                var colDefinition = new ColumnDefinition();
                Grid.ColumnDefinitions.Add(colDefinition);
            }

            // Widens the grid by the border on both sides.
            Grid.Width = Grid.Width + (borderThickness * 2);
            Grid.Height = Grid.Height + (borderThickness * 2);
        }

        public int ColumnCount {
            get { return Grid.ColumnDefinitions.Count; }
        }

        public Grid Grid { get; private set; }
        public int RowCount {
            get { return Grid.RowDefinitions.Count; }
        }

        public virtual UIElement this[int rowIdx, int colIdx] {
            get {
                CheckTableIndexes(rowIdx, colIdx);
                // Linear search through the children; an element is found only at the row and
                // column where it starts, not at other cells that it spans.
                foreach (UIElement ui in
                    Grid.Children) {
                    var r = (int)ui.GetValue(Grid.RowProperty);
                    var c = (int)ui.GetValue(Grid.ColumnProperty);
                    if (r == rowIdx && c == colIdx) {
                        return ui;
                    }
                }
                // An empty cell gives null.
                return null;
            }
            set {
                CheckTableIndexes(rowIdx, colIdx);

                // Assigning to an occupied cell removes the old element first, so each cell holds
                // at most one element placed through this indexer.
                var cur = this[rowIdx, colIdx];
                if (cur != null) {
                    Grid.Children.Remove(cur);
                }

                Grid.SetRow(value, rowIdx);
                Grid.SetColumn(value, colIdx);
                if (value is Cell) {
                    var v = (Cell)value;
                    // Cells take the table's border type and thickness on assignment, so these
                    // settings apply only to Cell instances placed through this indexer.
                    v.TableBorderType = tableBorderType;
                    v.CellBorderThickness = borderThickness;
                }
                Grid.Children.Add(value);
            }
        }

        public void SetColumWidth(int colIdx, string width) {
            CheckColumnIndex(colIdx);
            // Accepts strings such as "Auto", "*", "2*" or "120".
            Grid.ColumnDefinitions[colIdx].Width = (GridLength)gridLengthConverter.ConvertFromString(width);
        }

        public void SetRowHeight(int rowIdx, string height) {
            CheckRowIndex(rowIdx);
            Grid.RowDefinitions[rowIdx].Height = (GridLength)gridLengthConverter.ConvertFromString(height);
        }

        private void CheckColumnIndex(int colIdx) {
            // Checks against the count given to the constructor rather than the current column
            // definitions.
            if (colIdx < 0 || colIdx >= columnCount) {
                throw new ArgumentOutOfRangeException("colIdx");
            }
        }

        private void CheckRowIndex(int rowIdx) {
            if (rowIdx < 0 || rowIdx >= rowCount) {
                throw new ArgumentOutOfRangeException("rowIdx");
            }
        }

        private void CheckTableIndexes(int rowIdx, int colIdx) {
            CheckRowIndex(rowIdx);
            CheckColumnIndex(colIdx);
        }
    }
}
