/*
 * Connects a WPS document and its view models to a PagesManager that renders them on screen,
 * prints them and exports them to PDF. The document itself is passed to the pages manager as its
 * actions object, and the document's RebuildRequired event runs BuildDocument. Each build
 * recreates the head and body table managers so they take the current style sheet, settings and
 * printing flag. It then renders the pages and resizes the joint drawing to its new canvas. A page
 * overflow during rendering shows an error message and ends the application.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

using WPSMaker.Domain;
using WPSMaker.View.Controller.TableManager;
using WPSMaker.ViewModel;
using WPSMaker.View.Styling.StyleInstruction;
using WPSCommon.Util;

namespace WPSMaker.View.Controller
{
    public class WpsDocumentBuilder
    {
        private PagesManager pagesManager;

        private WpsDocumentVM wpsDocumentVM;
        private WpsDocument wpsDocument;
        private WpsMakerSettingsVM wpsMakerSettingsVM;
        private StylingSettings stylingSettings;

        public WpsDocumentBuilder(WpsDocumentVM wpsDocumentVM, WpsDocument wpsDocument, WpsMakerSettingsVM wpsMakerSettingsVM,
            StylingSettings stylingSettings, StackPanel pagesContainer, Canvas canvasContentArea)
        {
            this.wpsMakerSettingsVM = wpsMakerSettingsVM;
            this.wpsDocument = wpsDocument;
            this.stylingSettings = stylingSettings;
            this.wpsDocumentVM = wpsDocumentVM;

            // Must come before AddTableManagersToPagesManager, which assigns managers to this
            // instance and reads IsPrinting from it.
            this.pagesManager = new PagesManager(pagesContainer, canvasContentArea, wpsDocument.DocumentSettings.PageLayout,
                wpsMakerSettingsVM, wpsDocument);

            AddTableManagersToPagesManager();

            // Every later RebuildRequired, whatever its arguments, reruns the full build.
            wpsDocument.RebuildRequired += (i, v) => { BuildDocument(); };

            BuildDocument();
        }

        /// <summary>
        /// Mirrors PagesManager.Printing, which is true only while the print document is being
        /// built.
        /// </summary>
        public bool IsPrinting { get { return pagesManager.Printing; } }

        public void ExportPagesToPdf(string filename)
        {
            pagesManager.ExportPagesToPdf(filename);
        }

        public void PrintPages(string filePath)
        {
            pagesManager.PrintPages(filePath);
        }

        /// <summary>
        /// Replaces all table managers. The head manager is set on its own, and the body managers
        /// are added in the order their tables appear on the pages. IsPrinting, the style sheet and
        /// the highlight setting are read at call time and passed to each new manager.
        /// </summary>
        private void AddTableManagersToPagesManager()
        {
            PageLayoutSettings pageLayoutSettings = wpsDocument.DocumentSettings.PageLayout;
            DocumentSettings documentSettings = wpsDocument.DocumentSettings;
            Dictionary<string, List<StyleInstruction>> styleSheet = wpsDocumentVM.StyleSheet;
            bool darkHighlight = wpsMakerSettingsVM.UseDarkFieldHighlightColor;
            var layerVMs = wpsDocumentVM.JointDataVM.LayerVMs;

            pagesManager.headTableManager = new HeadDataTableManager(wpsDocumentVM.HeadDataVM,
            pageLayoutSettings, styleSheet, IsPrinting, darkHighlight);

            // lazy initialization -> add manager after settings are set (this method is called at ctor time)
            pagesManager.tableManagers.Clear();
            // The list was just cleared, so each build holds exactly one manager per table.
            pagesManager.tableManagers.Add(new WeldDataTableManager(wpsDocumentVM.WeldDataVM, documentSettings,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new JointDesignTableManager(wpsDocumentVM.JointDataVM.JointDrawingVM, wpsDocument,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new RemarksTableManager(wpsDocumentVM.JointDataVM.RemarkVM,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new DetailsForWeldingTableManager(layerVMs, wpsDocument,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new FillerMetalTableManager(layerVMs, documentSettings,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new FluxDryingTableManager(layerVMs,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new ShieldingGasPurgingGasTableManager(layerVMs, documentSettings,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new FurtherInformationTableManager(layerVMs, documentSettings,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new WeavingParametersTableManager(layerVMs, pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new HeatTreatmentTableManager(wpsDocumentVM.HeatTreatmentDataVM,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));
            pagesManager.tableManagers.Add(new FootDataTableManager(wpsDocumentVM.FootDataVM,
                pageLayoutSettings, styleSheet, IsPrinting, darkHighlight));

        }

        /// <summary>
        /// Managers are recreated before rendering so the pages reflect the current printing flag
        /// and settings. The drawing update reads the canvas size of the freshly rendered layout,
        /// so it must follow RenderPages.
        /// </summary>
        private void BuildDocument()
        {
            AddTableManagersToPagesManager();
            try
            {
                pagesManager.RenderPages();
                // workaround to adjust joint design CAD image view and dimensioning text size
                // after complete document rebuild
                var jointDrawingVM = wpsDocumentVM.JointDataVM.JointDrawingVM;
                Point newCanvasSize = jointDrawingVM.DxfModelUC.GetCanvasSize();
                jointDrawingVM.SetCanvasSizeAndDimensioningFontSize(
                    newCanvasSize, stylingSettings.DimensioningFontSize);
                jointDrawingVM.UpdateDrawingDxf();
            }
            catch (OverflowException ex)
            {
                // PagesManager throws this when a table needs more pages than its limit; the
                // message is shown unlocalized and the process ends with exit code 1.
                ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. "
                    + "To prevent further errors, WPS Maker is closing now.", ex, localizing: false);
                System.Environment.Exit(1);
            }
        }
    }
}
