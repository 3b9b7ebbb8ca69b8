/*
 * Lays out a WPS document's tables onto a stack of fixed-size page views, and turns those pages
 * into a print job or a PDF. RenderPages clears everything and feeds each table manager, in list
 * order, to GenerateAndInsertTable. That method measures the free height left on the current page,
 * asks the manager where to split its rows, and opens new pages through insertNewPage while
 * content remains. Every page starts with a head table, and all head tables are regenerated
 * whenever a page is added so page numbers and page count agree. After layout, height changes of
 * the placed tables trigger a rebuild through the document actions; the rebuild is deferred while
 * the overlay editor has focus. Printing and export move the page content into a FixedDocument and
 * then request a rebuild to refill the screen pages.
 */
using System;
using System.IO;
using System.Printing;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Markup;
using System.Windows.Xps;
using System.Windows.Xps.Packaging;
using System.Windows.Media;
using PdfSharp.Xps;

using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.View.Controller.TableManager;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.View.Controller
{
    public class PagesManager
    {
        /// <summary>
        /// Visible panel that mirrors the pages collection; the CollectionChanged handler in the
        /// constructor keeps its children in step with the collection.
        /// </summary>
        private readonly StackPanel container;
        private PageLayoutSettings pageLayoutSettings;
        /// <summary>
        /// Pages in document order; only insertNewPage adds to it and Clean empties it.
        /// </summary>
        private ObservableCollection<WpsDocumentPageV> pages;
        /// <summary>
        /// Index of the page being filled; -1 means no page yet, so the first insertNewPage makes
        /// it 0.
        /// </summary>
        private int currentPageIdx = -1;

        /// <summary>
        /// Body table managers, laid out one after another in this order by RenderPages.
        /// </summary>
        public List<TableManagerBase> tableManagers = new List<TableManagerBase>();
        /// <summary>
        /// Builds the head table that is the first child of every page; it must be set before the
        /// first page is inserted.
        /// </summary>
        public TableManagerBase headTableManager { get; set; }

        private WpsMakerSettingsVM wpsMakerSettingsVM;

        /// <summary>
        /// True only after the last page has loaded outside a render; while false,
        /// table_SizeChanged ignores height changes.
        /// </summary>
        private bool autoUpdating = false;
        /// <summary>
        /// Set for the duration of RenderPages so that a Loaded event raised meanwhile cannot
        /// switch autoUpdating on.
        /// </summary>
        private bool inhibitAutoUpdating;
        /// <summary>
        /// True only while GeneratePrintingFixedDocument rebuilds and copies the pages.
        /// </summary>
        public bool Printing { get; private set; }


        private IWpsDocumentActions wpsDocActions;
        /// <summary>
        /// Checked against the page index in insertNewPage: index 21, the 22nd page, is the first
        /// one that throws.
        /// </summary>
        private readonly int MAX_PAGES_COUNT = 20;
        /// <summary>
        /// Set when a table height changed while the overlay editor had focus; the rebuild then
        /// waits for focus to leave, and RenderPages clears the flag.
        /// </summary>
        private bool updatePending = false;

        public PagesManager(StackPanel pagesContainer, Canvas canvasContentArea, PageLayoutSettings pageLayoutSettings,
            WpsMakerSettingsVM wpsMakerSettingsVM, IWpsDocumentActions wpsDocActions)
        {
            this.pageLayoutSettings = pageLayoutSettings;
            this.wpsMakerSettingsVM = wpsMakerSettingsVM;
            container = pagesContainer;
            this.wpsDocActions = wpsDocActions;

            // OverlayManager is used through static members; it is initialised here with the
            // settings and canvas before any page is rendered.
            OverlayManager.Init(wpsMakerSettingsVM, canvasContentArea);

            pages = new ObservableCollection<WpsDocumentPageV>();
            // Mirrors added pages into the container at the same index. ObservableCollection.Clear
            // raises a reset with no old items, so Clean must also clear the container itself.
            pages.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                {
                    foreach (WpsDocumentPageV item in e.NewItems)
                    {
                        container.Children.Insert(e.NewStartingIndex, item);
                    }
                }
                if (e.OldItems != null)
                {
                    foreach (WpsDocumentPageV item in e.OldItems)
                    {
                        container.Children.Remove(item);
                    }
                }
            };

            // Runs the deferred rebuild once EditorHasFocus turns false after table_SizeChanged
            // had marked an update pending.
            OverlayManager.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "EditorHasFocus" && updatePending && !OverlayManager.EditorHasFocus)
                {
                    wpsDocActions.Rebuild();
                }
            };
        }

        /// <summary>
        /// Builds the print document, writes it as XPS into a memory stream, and converts that
        /// stream with PdfSharp.Xps to a PDF at filename. Building the print document moves the
        /// content off the screen pages, so a rebuild follows at the end.
        /// </summary>
        public void ExportPagesToPdf(string filename)
        {
            FixedDocument fixedDocument = GeneratePrintingFixedDocument();
            MemoryStream xpsStream = new MemoryStream();
            System.IO.Packaging.Package package = System.IO.Packaging.Package.Open(xpsStream, FileMode.Create);
            System.Windows.Xps.Packaging.XpsDocument xpsDocument = new System.Windows.Xps.Packaging.XpsDocument(package);

            // Write the XPS document.
            XpsDocumentWriter writer = System.Windows.Xps.Packaging.XpsDocument.CreateXpsDocumentWriter(xpsDocument);

            writer.Write(fixedDocument.DocumentPaginator);
            // Closing the XPS document and then the package flushes the written parts into the
            // stream before it is read back below.
            xpsDocument.Close();
            package.Close();
            //convert xps to pdf
            string pdfDocumentPath = filename;
            PdfSharp.Xps.XpsModel.XpsDocument doc = PdfSharp.Xps.XpsModel.XpsDocument.Open(xpsStream);

            XpsConverter.Convert(doc, pdfDocumentPath, 0);
            wpsDocActions.Rebuild();
        }

        /// <summary>
        /// Shows the print dialog preset to the layout's paper and orientation. Only when the user
        /// confirms is the document built and printed under the file name without extension (for
        /// "weld.wps", "weld"), and the screen pages rebuilt. Cancelling leaves the pages
        /// untouched.
        /// </summary>
        public void PrintPages(string filePath)
        {
            PrintDialog pd = new PrintDialog();
            SetPrintTicket(pd.PrintTicket);
            if (pd.ShowDialog() == true)
            {
                FixedDocument fixedDocument = GeneratePrintingFixedDocument();
                pd.PrintDocument(fixedDocument.DocumentPaginator, Path.GetFileNameWithoutExtension(filePath));
                wpsDocActions.Rebuild();
            }
        }

        /// <summary>
        /// Rebuilds all pages from scratch: pages and overlay canvas are cleared, each table
        /// manager is placed in order, and only then are the size listeners attached. autoUpdating
        /// stays false throughout, so size changes raised while measuring cannot start a nested
        /// rebuild.
        /// </summary>
        public void RenderPages()
        {
            // In order to obtain correct ActualHeight values, autoUpdating must be set to false.
            autoUpdating = false;
            // Avoids activating autoUpdating with the next RenderPages() call (eg. J15 UI).
            inhibitAutoUpdating = true;

            SaveKeyboardFocus();

            Clean();
            OverlayManager.ClearCanvas();
            foreach (var tableManager in tableManagers)
            {
                GenerateAndInsertTable(tableManager);
            }

            InitTableAutoUpdate();
            RestoreKeyboardFocus();
            // A full render makes any deferred update obsolete.
            updatePending = false;
            inhibitAutoUpdating = false;
        }

        /// <summary>
        /// Restores the state insertNewPage expects before the first page: no pages, an empty
        /// container and index -1.
        /// </summary>
        private void Clean()
        {
            pages.Clear();
            container.Children.Clear();
            currentPageIdx = -1;
        }

        /// <summary>
        /// Places one manager's rows across as many pages as needed. Each pass measures where the
        /// last element on the current page ends, passes the height below it to
        /// ComputeSplittRowIndex, and adds rows from contentStartIdx up to the returned split
        /// index. While content is left, the next pass starts at that split on a new page. If the
        /// split is -1, no rows are added and the same start is retried on the new page. The page
        /// limit in insertNewPage ends a table that never fits.
        /// </summary>
        private void GenerateAndInsertTable(TableManagerBase tm)
        {
            tm.Init();

            if (pages.Count == 0)
            {
                insertNewPage();
            }

            int contentStartIdx = 0;
            int contentSplitIdx = -1;

            do
            {
                // Forces a layout pass so that ActualHeight and the transformed positions below
                // reflect the elements just added.
                this.pages[this.currentPageIdx].UpdateLayout();

                // The page's single content stack; its first child is always the head table, so a
                // last child exists even on a fresh page.
                StackPanel currentTable = (StackPanel)this.pages[this.currentPageIdx].GridContentArea.Children[0];
                FrameworkElement lastChildOfCurrentTable = (FrameworkElement)currentTable.Children[currentTable.Children.Count - 1];

                // actualy used y pos for new table start
                Point tableStart = lastChildOfCurrentTable.TransformToAncestor(this.pages[this.currentPageIdx].GridContentArea).Transform(new Point(0, 0));
                // Example: a last element at Y 300 with height 120 and bottom margin 10 gives a
                // start of 430; in a content area 1000 high, 570 remain for this table.
                tableStart.Y += lastChildOfCurrentTable.ActualHeight + lastChildOfCurrentTable.Margin.Bottom;
                double usedHeightOfContentArea = this.pages[this.currentPageIdx].GridContentArea.ActualHeight - tableStart.Y;

                contentSplitIdx = tm.ComputeSplittRowIndex(contentStartIdx, this.pages[this.currentPageIdx], usedHeightOfContentArea);

                if (contentSplitIdx != -1)
                {
                    Grid tableTmp = tm.Generate(contentStartIdx, contentSplitIdx, 0, 0);
                    ((StackPanel)pages[currentPageIdx].GridContentArea.Children[0]).Children.Add(tableTmp);
                }

                if (tm.IsContentLeft(contentSplitIdx))
                {
                    if (contentSplitIdx != -1)
                    {
                        contentStartIdx = contentSplitIdx;
                    }

                    insertNewPage();
                }

            } while (tm.IsContentLeft(contentSplitIdx));
        }

        /// <summary>
        /// Builds a FixedDocument with one FixedPage per screen page. Printing stays true across
        /// the Rebuild call, so anything that reads it during that rebuild sees true. Each page's
        /// content grid is detached from the page's Root before it is added, because a WPF element
        /// can have only one parent. The screen pages are therefore empty afterwards until the next
        /// rebuild.
        /// </summary>
        private FixedDocument GeneratePrintingFixedDocument()
        {
            FixedDocument fixedDocument = new FixedDocument();
            // The page size is the layout bounds scaled by 0.96; for example, bounds of 1000 by
            // 1400 give 960 by 1344.
            fixedDocument.DocumentPaginator.PageSize = new Size(pageLayoutSettings.BoundsWidth * 0.96, pageLayoutSettings.BoundsHeight * 0.96);

            Printing = true;
            wpsDocActions.Rebuild();

            foreach (var page in pages)
            {
                FixedPage fixedPage = new FixedPage();
                fixedPage.Width = fixedDocument.DocumentPaginator.PageSize.Width;
                fixedPage.Height = fixedDocument.DocumentPaginator.PageSize.Height;
                PageContent pageContent = new PageContent();

                Grid content = page.PageContent;
                page.Root.Child = null;

                fixedPage.Children.Add(content);

                ((IAddChild)pageContent).AddChild(fixedPage);
                fixedDocument.Pages.Add(pageContent);
            }

            Printing = false;

            return fixedDocument;
        }

        /// <summary>
        /// Subscribes every element in each page's content stack, head table included, so that a
        /// later height change of any placed table can start a rebuild.
        /// </summary>
        private void InitTableAutoUpdate()
        {
            foreach (WpsDocumentPageV page in pages)
            {
                StackPanel table = (StackPanel)page.GridContentArea.Children[0];
                for (int cc = 0; cc < table.Children.Count; cc++)
                {
                    FrameworkElement cell = table.Children[cc] as FrameworkElement;
                    if (cell != null)
                    {
                        cell.SizeChanged += new SizeChangedEventHandler(table_SizeChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Opens the next page: it advances currentPageIdx, checks the limit, creates the page with
        /// a content stack holding a fresh head table, and appends it. The head tables of all pages
        /// are then regenerated with their page number and the new page count; adding a third page,
        /// for example, gives numbers 1, 2 and 3, each with count 3. Only the new last page keeps
        /// the Loaded handler.
        /// </summary>
        private void insertNewPage()
        {
            currentPageIdx++;

            if (currentPageIdx > MAX_PAGES_COUNT)
            {
                // Thrown first for index 21; WpsDocumentBuilder catches this exception type.
                throw new OverflowException("Maximum numbers of pages exceeded: " + MAX_PAGES_COUNT
                    + ". Probably a single cell is too big due to its content to fit on a single page");
            }

            WpsDocumentPageV newPage = new WpsDocumentPageV(pageLayoutSettings);
            StackPanel contentStackPanel = new StackPanel();
            Grid.SetColumn(contentStackPanel, 0);
            Grid.SetRow(contentStackPanel, 0);
            newPage.GridContentArea.Children.Add(contentStackPanel);

            headTableManager.Init();
            // This head is replaced in the loop below once the page is in the collection and the
            // final count is known.
            contentStackPanel.Children.Add(headTableManager.Generate(0, headTableManager.NContentRows, this.currentPageIdx + 1, 0));

            pages.Add(newPage);

            int pageNr = 1;

            // RemoveAt(0) drops the old head table, which always sits at index 0; pageNr counts
            // from 1 in page order.
            pages.ToList().ForEach(page =>
            {
                ((StackPanel)page.GridContentArea.Children[0]).Children.RemoveAt(0);
                ((StackPanel)page.GridContentArea.Children[0]).Children.Insert(0,
                    headTableManager.Generate(0, headTableManager.NContentRows, pageNr++, pages.Count));
            });

            // Removing the handler from all pages first leaves exactly one subscription, on the
            // newest last page.
            pages.ToList().ForEach(p => p.Loaded -= LastPage_Loaded);
            pages.ToList().Last().Loaded += LastPage_Loaded;
        }

        /// <summary>
        /// Turns auto updating on once the last page has loaded, unless RenderPages is still
        /// running.
        /// </summary>
        void LastPage_Loaded(object sender, RoutedEventArgs e)
        {
            if (!inhibitAutoUpdating) { this.autoUpdating = true; }
        }

        private void RestoreKeyboardFocus()
        {
        }

        private void SaveKeyboardFocus()
        {
        }

        /// <summary>
        /// Maps the layout's paper name to an ISO or North American media size; any other name
        /// leaves the media size the dialog provided. Orientation is always set from the Landscape
        /// flag.
        /// </summary>
        private void SetPrintTicket(PrintTicket printTicket)
        {
            switch (pageLayoutSettings.PaperName)
            {
                case "A0":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA0);
                    break;
                case "A1":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA1);
                    break;
                case "A2":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA2);
                    break;
                case "A3":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA3);
                    break;
                case "A4":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA4);
                    break;
                case "A5":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA5);
                    break;
                case "A6":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.ISOA6);
                    break;
                case "11x17":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.NorthAmerica11x17);
                    break;
                case "Executive":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.NorthAmericaExecutive);
                    break;
                case "Legal":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.NorthAmericaLegal);
                    break;
                case "Letter":
                    printTicket.PageMediaSize = new PageMediaSize(PageMediaSizeName.NorthAmericaLetter);
                    break;
            }

            if (pageLayoutSettings.Landscape)
            {
                printTicket.PageOrientation = PageOrientation.Landscape;
            }
            else
            {
                printTicket.PageOrientation = PageOrientation.Portrait;
            }
        }

        /// <summary>
        /// Reacts only to height changes while autoUpdating is on. It rebuilds at once, or, while
        /// the overlay editor has focus, marks the update pending for the focus handler set up in
        /// the constructor.
        /// </summary>
        private void table_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (autoUpdating && e.HeightChanged)
            {
                if (!OverlayManager.EditorHasFocus)
                {
                    wpsDocActions.Rebuild();
                }
                else
                {
                    updatePending = true;
                }
            }
        }
    }
}
