using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using WPSCommon.Util.Localization;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Dialogs;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.ViewModel.JointDesignVMs;
using WPSMaker.Domain;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    /// <summary>
    /// Builds a side-by-side block that shows the joint design drawing and the weld buildup drawing
    /// of one joint. Each half has a header cell in row 0 and a DxfModelUC in row 1. That drawing
    /// control binds to properties of the shared JointDrawingVM and highlights itself on hover.
    /// Clicking either drawing opens a modal editing dialog for the same view model and document.
    /// After the weld buildup dialog, the document is rebuilt.
    /// </summary>
    public class JointDesignTableManager : TableManagerBase
    {
        private JointDrawingVM jointDrawingVM;
        /// <summary>
        /// This document is passed into both dialogs, and it is rebuilt after the weld buildup
        /// dialog closes.
        /// </summary>
        private WpsDocument wpsDocument;

        public JointDesignTableManager(JointDrawingVM jointDrawingVM, WpsDocument wpsDocument,
            PageLayoutSettings pageLayoutSettings, Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor)
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.jointDrawingVM = jointDrawingVM;
            this.wpsDocument = wpsDocument;
            // Two header rows are declared here, and Init later declares two content rows.
            NHeaderRows = 2;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {
            // The grid has 4 rows and 3 columns. Only rows 0 and 1 receive cells, in columns 0 and
            // 2.
            GridTableManager tableManager = new GridTableManager(pageLayoutSettings, new Grid(), 4, 3, Table.TABLE_BORDER_THICKNESS, TableBorderType.HeaderAndColumnsWithoutTitle);
            // Columns 0 and 2 are star-sized and share the spare width equally. The fixed 40-unit
            // column 1 keeps the two drawings apart.
            tableManager.SetColumWidth(0, "*");
            tableManager.SetColumWidth(1, "40");
            tableManager.SetColumWidth(2, "*");
            // Row 1, which holds both drawings, has a fixed height of 250 units. The header row
            // keeps its default size.
            tableManager.SetRowHeight(1, "250");

            GenerateJointDesign(tableManager);
            GenerateWeldBuildup(tableManager);

            tableManager.Grid.Margin = new System.Windows.Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);

            return tableManager.Grid;
        }

        public override void Init()
        {
            NSplittableRows = 0;
            NContentRows = 2;

            InitDone();
        }

        /// <summary>
        /// Fills column 0: the localized "JointDesign" header at [0, 0] and the drawing at [1, 0].
        /// </summary>
        private void GenerateJointDesign(GridTableManager tableManager)
        {
            Cell cell = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("JointDesign")));
            Grid.SetColumnSpan(cell, 1);
            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            tableManager[0, 0] = cell;

            Cell cell2 = new Cell(tableManager.Grid, styleSheet);

            var dxfModelUC = new DxfModelUC();
            // Only this control is stored on the view model; the weld buildup control is not. This
            // gives the view model a reference to the drawing that is on screen.
            jointDrawingVM.DxfModelUC = dxfModelUC;
            // All the bindings below have no explicit source, so they resolve against this
            // DataContext.
            dxfModelUC.DataContext = jointDrawingVM;
            dxfModelUC.AutoFit = true;
            // With navigation off and edit mode None, the preview is view-only. Editing happens
            // only in the dialog.
            dxfModelUC.NavigationActivated = false;
            dxfModelUC.ShowWeldBuildup = false;
            dxfModelUC.WBEditMode = WeldBuildupUCEditMode.None;
            dxfModelUC.SetBinding(DxfModelUC.DrawingDxfProperty, new Binding("DrawingJDDxf"));
            dxfModelUC.SetBinding(DxfModelUC.DrawingBmpProperty, new Binding("DrawingJDBmp"));
            dxfModelUC.SetBinding(DxfModelUC.PreviewRotationProperty, new Binding("PreviewRotation"));
            dxfModelUC.SetBinding(DxfModelUC.PreviewScalingProperty, new Binding("PreviewScaling"));
            // The overlay highlight follows the pointer over the drawing.
            dxfModelUC.MouseEnter += (s, e) => OverlayManager.DisplayHighlight(s as FrameworkElement);
            dxfModelUC.MouseLeave += (s, e) => OverlayManager.RemoveHighlights();

            cell2.CellContent = dxfModelUC;
            // The drawing is clipped to the cell, so a scaled or rotated preview cannot paint
            // outside row 1.
            cell2.ClipToBounds = true;
            // PreviewMouseUp fires for any mouse button released over the cell, and each click
            // opens a new modal dialog.
            cell2.PreviewMouseUp +=
                delegate(object o, MouseButtonEventArgs e)
                {
                    JointDesignDialogVM vm = new JointDesignDialogVM(jointDrawingVM, wpsDocument);
                    JointDesignDialog dialog = new JointDesignDialog(vm);
                    // The main window owns the dialog, so ShowDialog blocks input to the main
                    // window until the dialog closes.
                    dialog.Owner = System.Windows.Application.Current.MainWindow;
                    dialog.ShowDialog();
                };

            tableManager[1, 0] = cell2;
            // The border type is set after the cell is placed in the grid.
            cell2.TableBorderType = TableBorderType.Primitive;
        }

        /// <summary>
        /// Fills column 2 the same way as GenerateJointDesign, but with the weld buildup drawings
        /// and segments.
        /// </summary>
        private void GenerateWeldBuildup(GridTableManager tableManager)
        {
            Cell cell = new Cell(tableManager.Grid, styleSheet, new HeaderTextBlock(DocumentLocalizer.Instance.LocalizeWithHypenInfo("WeldBuildup")));
            Grid.SetColumnSpan(cell, 1);
            cell.StyleTags.Add("TableDescription");
            cell.ApplyStyleTags();
            tableManager[0, 2] = cell;

            Cell cell2 = new Cell(tableManager.Grid, styleSheet);

            var dxfModelUC = new DxfModelUC();
            dxfModelUC.DataContext = jointDrawingVM;
            dxfModelUC.AutoFit = true;
            dxfModelUC.NavigationActivated = false;
            // Unlike the joint design preview, this control shows the weld buildup and binds
            // WBSegments.
            dxfModelUC.ShowWeldBuildup = true;
            dxfModelUC.WBEditMode = WeldBuildupUCEditMode.None;
            dxfModelUC.SetBinding(DxfModelUC.DrawingDxfProperty, new Binding("DrawingWBDxf"));
            dxfModelUC.SetBinding(DxfModelUC.DrawingBmpProperty, new Binding("DrawingWBBmp"));
            dxfModelUC.SetBinding(DxfModelUC.WBSegmentsProperty, new Binding("WBSegments"));
            dxfModelUC.SetBinding(DxfModelUC.PreviewRotationProperty, new Binding("PreviewRotation"));
            dxfModelUC.SetBinding(DxfModelUC.PreviewScalingProperty, new Binding("PreviewScaling"));
            dxfModelUC.MouseEnter += (s, e) => OverlayManager.DisplayHighlight(s as FrameworkElement);
            dxfModelUC.MouseLeave += (s, e) => OverlayManager.RemoveHighlights();
            cell2.CellContent = dxfModelUC;

            cell2.PreviewMouseUp +=
                delegate(object o, MouseButtonEventArgs e)
                {
                    WeldBuildupDialogVM vm = new WeldBuildupDialogVM(jointDrawingVM, wpsDocument);
                    WeldBuildupDialog dialog = new WeldBuildupDialog(vm);
                    dialog.Owner = System.Windows.Application.Current.MainWindow;
                    dialog.ShowDialog();
                    // The rebuild runs after ShowDialog returns, whatever way the dialog was
                    // closed.
                    wpsDocument.Rebuild();
                };

            tableManager[1, 2] = cell2;
            cell2.TableBorderType = TableBorderType.Primitive;
        }
    }
}
