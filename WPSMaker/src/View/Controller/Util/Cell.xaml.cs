/*
 * A bordered user control that presents one table cell's content and styles that content from a
 * shared style sheet. It draws only the border sides that its table border type and grid position
 * call for. The border is recomputed whenever CellBorderThickness or TableBorderType is set, using
 * the cell's Grid.Row and Grid.Column at that moment and the row count of the parent grid.
 * ApplyStyleTags runs the sheet's "Default" instructions and then those for each of the cell's
 * StyleTags, on the content and on up to two levels of panel children.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Resources;
using WPSMaker.View.Styling.StyleInstruction;

namespace WPSMaker.View.Controller.Util
{
    /// <summary>
    /// Interaction logic for Cell.xaml
    /// </summary>
    public partial class Cell : UserControl
    {
        /// <summary>
        /// Grid the cell sits in; its row count decides which cells belong to the last row.
        /// </summary>
        private Grid parentGrid;
        /// <summary>
        /// Style instructions by tag; it must contain a "Default" entry, because ApplyStyling
        /// indexes that key directly and the dictionary throws for a missing key.
        /// </summary>
        private Dictionary<string, List<StyleInstruction>> styleSheet;

        /// <summary>
        /// Overwritten from the attached Grid properties on each CalcThickness call.
        /// </summary>
        private int gridRow = -1;
        private int gridCol = -1;

        private double _cellBorderThckness;
        /// <summary>
        /// Setting this recomputes the border at once, so the cell should already carry its
        /// Grid.Row and Grid.Column; otherwise the attached properties' default of 0 is used.
        /// </summary>
        public double CellBorderThickness
        {
            get
            {
                return _cellBorderThckness;
            }
            set
            {
                _cellBorderThckness = value;
                this.Root.BorderThickness = this.CalcThickness(value);
            }
        }

        public object CellContent
        {
            get { return MyContentPresenter.Content; }
            set { this.MyContentPresenter.Content = value; }
        }

        private TableBorderType _tableBorderType;
        /// <summary>
        /// Changing the type recomputes the border with the current CellBorderThickness, so the two
        /// setters can be called in either order.
        /// </summary>
        public TableBorderType TableBorderType
        {
            get
            {
                return _tableBorderType;
            }
            set
            {
                _tableBorderType = value;
                this.Root.BorderThickness = this.CalcThickness(CellBorderThickness);
            }
        }

        /// <summary>
        /// Tags looked up in the style sheet after "Default"; the list starts empty and callers
        /// fill it before ApplyStyleTags.
        /// </summary>
        public List<string> StyleTags { get; private set; }

        public Cell(Grid parentGrid, Dictionary<string, List<StyleInstruction>> styleSheet, object cellContent = null)
            : base()
        {
            InitializeComponent();
            this.StyleTags = new List<string>();

            this.parentGrid = parentGrid;
            this.styleSheet = styleSheet;
            this.CellContent = cellContent;
        }

        /// <summary>
        /// Styles the content itself, then each child of a panel content, then each child of any
        /// such child that is itself a panel. A child Cell is unwrapped to its content, but this
        /// cell's tags are used throughout; elements nested more than two levels down are not
        /// styled.
        /// </summary>
        public void ApplyStyleTags()
        {
            ApplyStyling(this.CellContent);

            Panel cellContentPanel = CellContent as Panel;
            if (cellContentPanel != null)
            {
                foreach (var uiElement in cellContentPanel.Children)
                {
                    object styleTarget = uiElement;

                    if (uiElement is Cell)
                    {
                        styleTarget = ((Cell)uiElement).CellContent;
                    }

                    ApplyStyling(styleTarget);

                    Panel subPanel = styleTarget as Panel;
                    if (subPanel != null)
                    {
                        foreach (var subUiElement in subPanel.Children)
                        {
                            ApplyStyling(subUiElement);
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Null controls are skipped. Default instructions run first and tag instructions after
        /// them in StyleTags order, so a tag's instruction is applied after the default ones on the
        /// same control; tags missing from the sheet are ignored.
        /// </summary>
        private void ApplyStyling(object control)
        {
            if (control != null)
            {
                // apply the "Default" Style first
                foreach (StyleInstruction styleInst in styleSheet["Default"])
                {
                    styleInst.StyleObject(control);
                }

                // apply all other tags supported by the control
                foreach (string tag in StyleTags)
                {
                    if (styleSheet.ContainsKey(tag))
                    {
                        foreach (StyleInstruction styleInst in styleSheet[tag])
                        {
                            styleInst.StyleObject(control);
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Returns the border sides for this cell so that adjacent cells do not double a shared
        /// line: interior cells draw their right side, and the left side appears only in column 0.
        /// Within each border type the checks are not exclusive; later checks add sides to earlier
        /// ones. Unknown types get a uniform border.
        /// </summary>
        public Thickness CalcThickness(double intendedThickness)
        {
            this.gridRow = (int)this.GetValue(Grid.RowProperty);
            this.gridCol = (int)this.GetValue(Grid.ColumnProperty);

            Thickness calcedThickness = new Thickness(0);

            switch (this.TableBorderType)
            {
                // Example for a 4-row grid: row 0, column 2 gets top, right and bottom; row 2,
                // column 0 gets left and right only; row 3, column 1 gets right and bottom. The
                // header is boxed, the columns are separated, and the last row closes the table.
                case TableBorderType.HeaderAndColumns:
                    if (gridRow == 0 && gridCol == 0)
                    {
                        calcedThickness.Left = intendedThickness;
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridRow == 0)
                    {
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridCol == 0)
                    {
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Left = intendedThickness;
                    }
                    if (gridCol > 0)
                    {
                        calcedThickness.Right = intendedThickness;
                    }
                    if (gridRow == this.parentGrid.RowDefinitions.Count() - 1)
                    {
                        calcedThickness.Bottom = intendedThickness;
                    }
                    return calcedThickness;
                // Same pattern shifted down one row: row 0 gets no sides unless it is the grid's
                // only row, and row 1 acts as the boxed header.
                case TableBorderType.HeaderAndColumnsWithoutTitle:
                    if (gridRow == 1 && gridCol == 0)
                    {
                        calcedThickness.Left = intendedThickness;
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridRow == 1)
                    {
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridCol == 0 && gridRow > 0)
                    {
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Left = intendedThickness;
                    }
                    if (gridCol > 0 && gridRow > 0)
                    {
                        calcedThickness.Right = intendedThickness;
                    }
                    if (gridRow == this.parentGrid.RowDefinitions.Count() - 1)
                    {
                        calcedThickness.Bottom = intendedThickness;
                    }
                    return calcedThickness;
                // Like the previous type, except that row 1 has no bottom side, so no line
                // separates it from the rows below; only the last row is closed at the bottom.
                case TableBorderType.ColumnsWithoutTitle:
                    if (gridRow == 1 && gridCol == 0)
                    {
                        calcedThickness.Left = intendedThickness;
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                    }
                    if (gridRow == 1)
                    {
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                    }
                    if (gridCol == 0 && gridRow > 0)
                    {
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Left = intendedThickness;
                    }
                    if (gridCol > 0 && gridRow > 0)
                    {
                        calcedThickness.Right = intendedThickness;
                    }
                    if (gridRow == this.parentGrid.RowDefinitions.Count() - 1)
                    {
                        calcedThickness.Bottom = intendedThickness;
                    }
                    return calcedThickness;
                // Every cell draws its right and bottom sides, row 0 adds the top and column 0
                // adds the left, giving a full grid with each line drawn once. No last-row check
                // is needed because every cell already has a bottom.
                case TableBorderType.FullGrid:
                    if (gridRow == 0 && gridCol == 0)
                    {
                        calcedThickness.Left = intendedThickness;
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridRow == 0)
                    {
                        calcedThickness.Top = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridCol == 0)
                    {
                        calcedThickness.Left = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                        calcedThickness.Bottom = intendedThickness;
                    }
                    if (gridCol > 0)
                    {
                        calcedThickness.Bottom = intendedThickness;
                        calcedThickness.Right = intendedThickness;
                    }
                    return calcedThickness;
                default:
                    return new Thickness(intendedThickness);
            }
        }
    }
}
