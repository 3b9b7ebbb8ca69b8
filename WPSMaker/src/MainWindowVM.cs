/*
 * Serves as the view model behind the main window: it holds the current WPS document and exposes
 * the commands for file handling, printing, PDF export, page setup, editing the user data files,
 * help, updates and licensing. New, Open and Import each replace the document model and its view
 * model together, then InitWpsDocEnvironment creates a settings view model and a page builder for
 * the window's page container and canvas. Saving runs through Save, which checks the license and
 * then either writes to FilePath or goes through SaveAs, which asks for a path and calls Save
 * again. Close sits in front of every operation that replaces the document, and it returns false
 * when the user cancels or the save fails. Print, Save, Save As, Save As Template and PDF export
 * all depend on the application's LicenseCheck.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using WPSCommon.DataEditor;
using WPSCommon.View.Dialogs;
using WPSMaker.View.Controller;
using WPSMaker.View.Dialogs;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker;
using WPSMaker.ViewModel;
using System.Diagnostics;
using WPSCommon.Util.Localization;
using WPSCommon.Util;
using WPSMaker.Util;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Text;
using System.ComponentModel;
using Application = System.Windows.Application;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker
{
    /// <summary>
    /// The constructor creates no document, so members that use wpsDocument or WpsDocumentVM
    /// without a null check, such as page setup, print and export, need New, Open or Import to have
    /// run first.
    /// </summary>
    public class MainWindowVM:
        ViewModelBase
    {
        #region Fields

        // properties:

        WpsDocumentVM _wpsDocumentVM;
        /// <summary>
        /// Created again for each document in InitWpsDocEnvironment, from that document's styling
        /// settings.
        /// </summary>
        WpsMakerSettingsVM _wpsMakerSettingsVM;

        // other fields:

        Canvas canvasContentArea;
        /// <summary>
        /// The window whose Title SetWindowTitle writes and which ExitCmd closes.
        /// </summary>
        MainWindow MainWindow;
        StackPanel pagesContainer;

        /// <summary>
        /// Created once in the constructor and kept when documents are replaced, so the printer
        /// chosen in page setup stays for the life of this view model.
        /// </summary>
        PrinterSettings printerSettings;

        /// <summary>
        /// The document model that is loaded, saved and rebuilt. It is always replaced together
        /// with WpsDocumentVM, which wraps it.
        /// </summary>
        WpsDocument wpsDocument;

        /// <summary>
        /// Print and PDF export go through this builder, which is recreated for each document in
        /// InitWpsDocEnvironment.
        /// </summary>
        WpsDocumentBuilder wpsDocumentBuilder;
        #endregion

        #region Constructors

        /// <summary>
        /// Stores the two panels that every later page builder draws into, and the window whose
        /// title and lifetime this class controls.
        /// </summary>
        public MainWindowVM(StackPanel pagesContainer, Canvas canvasContentArea, MainWindow mainWindow)
        {
            this.pagesContainer = pagesContainer;
            this.canvasContentArea = canvasContentArea;
            this.MainWindow = mainWindow;

            printerSettings = new PrinterSettings();
        }
        #endregion

        #region Properties

        /// <summary>
        /// The setter is private, so only New, Open and Import replace the document view model.
        /// Each replacement raises a change notification under the name "WpsDocumentVM".
        /// </summary>
        public WpsDocumentVM WpsDocumentVM
        {
            get
            {
                return this._wpsDocumentVM;
            }
            private set
            {
                this.SetProperty(ref this._wpsDocumentVM, value, "WpsDocumentVM");
            }
        }

        /// <summary>
        /// Replaced only inside InitWpsDocEnvironment, once per document.
        /// </summary>
        public WpsMakerSettingsVM WpsMakerSettingsVM
        {
            get
            {
                return this._wpsMakerSettingsVM;
            }
            private set
            {
                this.SetProperty(ref this._wpsMakerSettingsVM, value, "WpsMakerSettingsVM");
            }
        }

        private double _zoomScalingFactor = 1.0;
        /// <summary>
        /// Starts at 1.0. Unlike the two properties above, it has a public setter, and nothing in
        /// this class reads it.
        /// </summary>
        public double ZoomScalingFactor
        {
            get
            {
                return this._zoomScalingFactor;
            }
            set
            {
                this.SetProperty(ref this._zoomScalingFactor, value, "ZoomScalingFactor");
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds the title from the dirty marker, the file name and the product version. For
        /// example, a dirty document at C:\docs\Weld1.wpsx gives "*Weld1 - WPS Maker " followed by
        /// the major.minor version. Nothing happens while no document is loaded.
        /// </summary>
        public void SetWindowTitle()
        {
            if (this.WpsDocumentVM != null)
            {
                StringBuilder sb = new StringBuilder();
                if (this.WpsDocumentVM.Dirty)
                {
                    sb.Append("*");
                }
                sb.Append(Path.GetFileNameWithoutExtension(this.WpsDocumentVM.FilePath));
                sb.Append(" - ");
                sb.Append("WPS Maker " + ProductVersionHelper.GetMajorMinor());

                this.MainWindow.Title = sb.ToString();
            }
        }

        /// <summary>
        /// The order follows the constructor arguments: the settings view model needs the document
        /// view model, and the builder needs both of them plus the two panels. Rebuild runs last,
        /// once both objects exist for the new document.
        /// </summary>
        private void InitWpsDocEnvironment()
        {
            this.WpsMakerSettingsVM = new WpsMakerSettingsVM(this.WpsDocumentVM, this.wpsDocument.DocumentSettings.Styling, this.wpsDocument);
            this.wpsDocumentBuilder = new WPSMaker.View.Controller.WpsDocumentBuilder(this.WpsDocumentVM, this.wpsDocument, this.WpsMakerSettingsVM, this.wpsDocument.DocumentSettings.Styling, this.pagesContainer, this.canvasContentArea);

            this.wpsDocument.Rebuild();
        }

        /// <summary>
        /// The file path is set to a localized placeholder name, and WasSaved is not set here, so
        /// the first Save for a new document goes through SaveAs.
        /// </summary>
        private void NewDocument()
        {
            this.wpsDocument = WpsDocumentLogic.CreateFromTemplate();
            this.WpsDocumentVM = new WpsDocumentVM(this.wpsDocument, this);
            this.WpsDocumentVM.FilePath = UILocalizer.Instance.LocalizeWithUIPrefix("NewWPSDocument");
            InitWpsDocEnvironment();
            // Clearing the dirty state after setup means whatever state InitWpsDocEnvironment and
            // Rebuild leave behind does not count as an unsaved change.
            this.wpsDocument.ResetDirty();
        }

        /// <summary>
        /// Load runs before any field is assigned, so if it throws, the previous document and view
        /// model stay in place and the exception reaches the caller. WasSaved is set to true so
        /// that a later Save writes straight back to this file without a dialog.
        /// </summary>
        private void OpenDocument(string filename)
        {
            this.wpsDocument = WpsDocumentLogic.Load(filename);
            this.WpsDocumentVM = new WpsDocumentVM(this.wpsDocument, this);
            this.WpsDocumentVM.FilePath = filename;
            this.WpsDocumentVM.WasSaved = true;
            InitWpsDocEnvironment();
            this.wpsDocument.ResetDirty();
        }

        /// <summary>
        /// The document's FilePath is passed to PrintPages along with the request.
        /// </summary>
        private void PrintDocument()
        {
            try
            {
                // A printing error, such as no printer installed, is shown and the document stays open.
                this.wpsDocumentBuilder.PrintPages(WpsDocumentVM.FilePath);
            }
            catch (Exception ex)
            {
                ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAnError", ex, true);
            }
        }

        /// <summary>
        /// ResetDirty runs only after Save returns. If Save throws, the exception reaches Save()
        /// below, which reports it, and the document stays dirty.
        /// </summary>
        private void SaveDocument()
        {
            WpsDocumentLogic.Save(this.wpsDocument, this.WpsDocumentVM.FilePath);
            this.wpsDocument.ResetDirty();
        }

        #endregion

        #region Commands

        private RelayCommand<object> _checkUpdateCmd;
        /// <summary>
        /// Built through GetRelayCommand, which receives the backing field by reference. The update
        /// dialog is modal and owned by the application's main window.
        /// </summary>
        public ICommand CheckUpdateCmd
        {
            get
            {
                return GetRelayCommand(ref _checkUpdateCmd, (param) =>
                {
                    CheckForUpdatesDialog dialog = new CheckForUpdatesDialog();
                    dialog.Owner = Application.Current.MainWindow;
                    dialog.ShowDialog();
                });
            }
        }

        /// <summary>
        /// Receives the window's cancellable closing arguments. When Close() refuses because the
        /// user cancelled or the save failed, Cancel is set to true and the window stays open.
        /// </summary>
        private RelayCommand<CancelEventArgs> _closeCmd;
        public ICommand CloseCmd
        {
            get
            {
                return _closeCmd ??
                  (_closeCmd = new RelayCommand<CancelEventArgs>((param) =>
                  {
                      if (!Close())
                      {
                          // The argument can be null when the command runs without closing
                          // arguments, and then a refusal has no effect.
                          if (param != null)
                          {
                              param.Cancel = true;
                          }
                      }
                  }));


            }
        }

        /// <summary>
        /// Opens the user's base metal CSV file in the data editor, then reloads the base metals so
        /// the edits take effect.
        /// </summary>
        private RelayCommand<object> _editBaseMetalsCmd;
        public ICommand EditBaseMetalsCmd
        {
            get
            {
                return _editBaseMetalsCmd ??
                  (_editBaseMetalsCmd = new RelayCommand<object>((param) =>
                  {
                      try
                      {
                          // If the file is missing, its folder is created and the file is seeded
                          // with only a header row. Directory.CreateDirectory does nothing when
                          // the folder already exists.
                          string path = UserDataFolder.Get_2_0_0_Path() + @".\Resources\BaseMetals\data\user.csv";
                          if (!File.Exists(path))
                          {
                              Directory.CreateDirectory(Path.GetDirectoryName(path));
                              // The header is a single line of column names separated by
                              // semicolons, which gives the editor its columns on an empty file.
                              File.WriteAllLines(path, new string[] { "Group;Reference;Name;Number;Material" });
                          }

                          Window wnd = new DataEditorMainWindow(path);
                          wnd.Owner = Application.Current.MainWindow;
                          wnd.ShowDialog();

                          // Runs only after the modal editor has closed and only if nothing above
                          // threw. Any exception, whether from the file work, the editor or the
                          // reload, produces the single file access message.
                          BaseMetalManager.Instance.ReadBaseMetalFiles();

                      }
                      catch (Exception ex)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", ex, true);
                      }
                  }));
            }
        }

        private RelayCommand<object> _editFillerMetalsCmd;
        /// <summary>
        /// Follows the same pattern as base metals, with its own file, its own semicolon header and
        /// a reload of the filler metals.
        /// </summary>
        public ICommand EditFillerMetalsCmd
        {
            get
            {
                return _editFillerMetalsCmd ??
                  (_editFillerMetalsCmd = new RelayCommand<object>((param) =>
                  {
                      try
                      {
                          string path = UserDataFolder.Get_2_0_0_Path() + @".\Resources\FillerMetals\data\user.csv";
                          if (!File.Exists(path))
                          {
                              Directory.CreateDirectory(Path.GetDirectoryName(path));
                              File.WriteAllLines(path, new string[] { "Manufacturer;Tradename;Reference;Name;Number;Material" });
                          }

                          Window wnd = new DataEditorMainWindow(path);
                          wnd.Owner = Application.Current.MainWindow;
                          wnd.ShowDialog();

                          FillerMetalManager.Instance.ReadFillerMetalFiles();
                      }
                      catch (Exception ex)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", ex, true);
                      }
                  }));
            }
        }

        private RelayCommand<object> _editGasesCmd;
        /// <summary>
        /// Follows the same pattern as base metals. The gas header adds one percentage column for
        /// each gas component, and the gases are reloaded after the editor closes.
        /// </summary>
        public ICommand EditGasesCmd
        {
            get
            {
                return _editGasesCmd ??
                  (_editGasesCmd = new RelayCommand<object>((param) =>
                  {
                      try
                      {
                          string path = UserDataFolder.Get_2_0_0_Path() + @".\Resources\Gases\data\user.csv";
                          if (!File.Exists(path))
                          {
                              Directory.CreateDirectory(Path.GetDirectoryName(path));
                              File.WriteAllLines(path, new string[] { "Tradename;Manufacturer;Symbol;Reference;Designation;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO [%]" });
                          }

                          Window wnd = new DataEditorMainWindow(path);
                          wnd.Owner = Application.Current.MainWindow;
                          wnd.ShowDialog();

                          GasManager.Instance.ReadGasFiles();
                      }
                      catch (Exception ex)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", ex, true);
                      }
                  }));
            }
        }

        private RelayCommand<object> _exitCmd;
        /// <summary>
        /// Closes the main window instead of calling Close() here directly.
        /// </summary>
        public ICommand ExitCmd
        {
            get
            {
                return _exitCmd ??
                  (_exitCmd = new RelayCommand<object>((param) =>
                  {
                      this.MainWindow.Close();
                  }));
            }
        }

        private RelayCommand<object> _exportAsPdfCmd;
        /// <summary>
        /// Exports the pages to a PDF file through the builder after asking the user for a target
        /// path.
        /// </summary>
        public ICommand ExportAsPdfCmd
        {
            get
            {
                return _exportAsPdfCmd ??
                  (_exportAsPdfCmd = new RelayCommand<object>((param) =>
                  {
                      // The check runs before any dialog, so an unlicensed user sees the demo
                      // message and nothing else.
                      if (!((App)Application.Current).LicenseCheck)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.DemoVersionErrorMessage", null, true);
                          return;
                      }
                      SaveFileDialog dialog = new SaveFileDialog();
                      // The suggested name keeps the document's base name. For example,
                      // C:\docs\Weld1.wpsx suggests "Weld1.pdf". A blank FilePath leaves the
                      // dialog's name empty.
                      if (!string.IsNullOrWhiteSpace(this.WpsDocumentVM.FilePath))
                      {
                          dialog.FileName = Path.GetFileNameWithoutExtension(this.WpsDocumentVM.FilePath) + ".pdf";
                      }
                      dialog.DefaultExt = ".pdf";
                      // WinForms filters take the form description|pattern, so this yields the
                      // localized label, then "|*.pdf".
                      dialog.Filter = System.String.Format("{0:s}|*{1:s}", UILocalizer.Instance.LocalizeWithUIPrefix("PDFDocuments"), ".pdf");
                      if (dialog.ShowDialog() == DialogResult.OK)
                      {
                          try
                          {
                              this.wpsDocumentBuilder.ExportPagesToPdf(dialog.FileName);
                          }
                          catch (Exception)
                          {
                              // The export exception is not passed on, so the message carries no
                              // detail.
                              ErrorHandling.DisplayErrorMessage("ui.SorryTheFileCouldNotBeSaved", null, true);
                          }
                      }
                  }));
            }
        }

        private RelayCommand<object> _importCmd;
        /// <summary>
        /// Imports a ".wps" file, unlike Open, which reads ".wpsx". Close() runs first, and if the
        /// user cancels it, nothing else happens.
        /// </summary>
        public ICommand ImportCmd
        {
            get
            {
                return _importCmd ??
                  (_importCmd = new RelayCommand<object>((param) =>
                  {
                      // The unsaved-changes prompt comes before the file dialog, so cancelling the
                      // file dialog afterwards still leaves the current document loaded.
                      if (!Close())
                      {
                          return;
                      }

                      // ask for source file for import
                      OpenFileDialog dialog = new OpenFileDialog();
                      dialog.DefaultExt = ".wps";
                      dialog.RestoreDirectory = true;
                      dialog.Filter = System.String.Format("{0:s}|*{1:s}", UILocalizer.Instance.LocalizeWithUIPrefix("WPSDocuments"), ".wps");
                      if (dialog.ShowDialog() == DialogResult.OK)
                      {
                          try
                          {
                              // The importer writes its log into this in-memory stream, which is
                              // shown to the user once the import succeeds.
                              using (Stream stream = new MemoryStream())
                              {
                                  // The fields are assigned only after Import returns. If Import
                                  // throws, the previous document stays. Unlike NewDocument and
                                  // OpenDocument, this path sets neither FilePath nor WasSaved and
                                  // does not reset the dirty state.
                                  this.wpsDocument = WPSMaker.Logic.WpsImport_V_1_0.Instance.Import(dialog.FileName, stream);
                                  this.WpsDocumentVM = new WpsDocumentVM(this.wpsDocument, this);
                                  this.InitWpsDocEnvironment();

                                  // print log file
                                  stream.Position = 0;
                                  // Import leaves the stream position at the end of what it wrote,
                                  // so the position reset above is needed for ReadToEnd to return
                                  // the whole log instead of an empty string.
                                  StreamReader reader = new StreamReader(stream);
                                  NotepadHelper.ShowMessage(reader.ReadToEnd(), "Import Log");
                              }
                          }
                          catch (InvalidOperationException ex)
                          {
                              // Both InvalidOperationException and InvalidWpsDocumentException map
                              // to the file format message. Any other exception is reported as a
                              // file access problem.
                              ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileFormat", ex, true);
                              return;
                          }
                          catch (InvalidWpsDocumentException ex)
                          {
                              ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileFormat", ex, true);
                              return;
                          }
                          catch (Exception ex)
                          {
                              ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", ex, true);
                              return;
                          }
                      }
                  }));
            }
        }

        private RelayCommand<object> _licenseDataCmd;
        /// <summary>
        /// Shows the license data dialog modally, owned by the first open application window.
        /// </summary>
        public ICommand LicenseDataCmd
        {
            get
            {
                return GetRelayCommand(ref _licenseDataCmd, (param) =>
                {
                    LicenceDataDialog dialog = new LicenceDataDialog();
                    dialog.Owner = Application.Current.Windows[0];
                    // After the dialog closes, the license is checked again, which can change the
                    // LicenseCheck value that Print, Save, Save As, Save As Template and Export
                    // read.
                    dialog.ShowDialog();
                    ((App)Application.Current).CheckLicense();
                });
            }
        }

        private RelayCommand<string> _loadFileFromPathCmd;
        /// <summary>
        /// Opens the file at the given path and turns each failure into a localized message. Open
        /// uses this command so that its error handling applies.
        /// </summary>
        public ICommand LoadFileFromPathCmd
        {
            get
            {
                return _loadFileFromPathCmd ??
                  (_loadFileFromPathCmd = new RelayCommand<string>((param) =>
                  {
                      try
                      {
                          // If OpenDocument throws, the previous document stays loaded, and the
                          // catches below only report the failure.
                          OpenDocument(param);
                      }
                      catch (IncompatibleWpsDocumentVersionException e)
                      {
                          // Version mismatches get their own message and are caught before the two
                          // format exceptions and the general Exception case.
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileVersion", e, true);
                          return;
                      }
                      catch (InvalidOperationException e)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileFormat", e, true);
                          return;
                      }
                      catch (InvalidWpsDocumentException e)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileFormat", e, true);
                          return;
                      }
                      catch (Exception ex)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", ex, true);
                          return;
                      }
                  }));
            }
        }

        private RelayCommand<object> _newCmd;
        /// <summary>
        /// A new document is created only when Close() allows it, that is, after saving, discarding
        /// or finding no unsaved changes.
        /// </summary>
        public ICommand NewCmd
        {
            get
            {
                return _newCmd ??
                  (_newCmd = new RelayCommand<object>((param) =>
                  {
                      if (Close())
                      {
                          NewDocument();
                      }
                  }));
            }
        }

        private RelayCommand<object> _openAboutCmd;
        /// <summary>
        /// Shows the about dialog modally, owned by the main window.
        /// </summary>
        public ICommand OpenAboutCmd
        {
            get
            {
                return GetRelayCommand(ref _openAboutCmd, (param) =>
                {
                    AboutDialog dialog = new AboutDialog();
                    dialog.Owner = Application.Current.MainWindow;
                    dialog.ShowDialog();
                });
            }
        }

        private RelayCommand<object> _openCmd;
        /// <summary>
        /// The ".wpsx" file dialog appears only after Close() has allowed it. Cancelling the dialog
        /// leaves the current document loaded.
        /// </summary>
        public ICommand OpenCmd
        {
            get
            {
                return _openCmd ??
                  (_openCmd = new RelayCommand<object>((param) =>
                  {
                      if (Close())
                      {
                          OpenFileDialog dialog = new OpenFileDialog();
                          dialog.DefaultExt = ".wpsx";
                          dialog.RestoreDirectory = true;
                          dialog.Filter = System.String.Format("{0:s}|*{1:s}", UILocalizer.Instance.LocalizeWithUIPrefix("WPSDocuments"), ".wpsx");
                          if (dialog.ShowDialog() == DialogResult.OK)
                          {
                              // Executing the command, instead of calling OpenDocument, routes the
                              // path through the error handling in LoadFileFromPathCmd.
                              LoadFileFromPathCmd.Execute(dialog.FileName);
                          }
                      }
                  }));
            }
        }

        private RelayCommand<object> _openHelpCmd;
        /// <summary>
        /// Opens the help address taken from the localization resources.
        /// </summary>
        public ICommand OpenHelpCmd
        {
            get
            {
                return GetRelayCommand(ref _openHelpCmd, (param) =>
                {
                    // Nothing happens when the localized value is null. Any exception from
                    // Process.Start is ignored, so a failure shows no message.
                    string url = UILocalizer.Instance.Localize("ui.ViewHelpUri");
                    if (url != null)
                    {
                        try
                        {
                            System.Diagnostics.Process.Start(url);
                        }
                        catch (Exception)
                        {
                        }
                    }
                });
            }
        }

        private RelayCommand<object> _pageSetupCmd;
        /// <summary>
        /// Edits the document's page layout with the WinForms page setup dialog.
        /// </summary>
        public ICommand PageSetupCmd
        {
            get
            {
                return _pageSetupCmd ??
                  (_pageSetupCmd = new RelayCommand<object>((param) =>
                  {
                      PageSettings pageSettings = new PageSettings(printerSettings);
                      // The page settings are built on the shared printer settings and then filled
                      // in from the document's current page layout, so the dialog opens with the
                      // document's values.
                      WpsDocumentLogic.GetPageLayoutSettings(pageSettings, wpsDocument.DocumentSettings.PageLayout, printerSettings);
                      PageSetupDialog dialog = new PageSetupDialog();
                      // The dialog edits pageSettings and printerSettings in place. The printer
                      // choice therefore stays in the field even when the dialog is cancelled.
                      dialog.PrinterSettings = printerSettings;
                      dialog.PageSettings = pageSettings;
                      dialog.ShowNetwork = false;
                      dialog.EnableMetric = true;
                      DialogResult dialogResult = dialog.ShowDialog();
                      if (dialogResult == DialogResult.OK)
                      {
                          // The edited page settings are written back only on OK. Cancelling
                          // leaves the document's layout unchanged.
                          WpsDocumentLogic.SetPageLayoutSettings(pageSettings, wpsDocument.DocumentSettings.PageLayout, wpsDocument);
                      }
                  }));
            }
        }

        private RelayCommand<object> _printCmd;
        /// <summary>
        /// Prints the document once the license check passes.
        /// </summary>
        public ICommand PrintCmd
        {
            get
            {
                return _printCmd ??
                  (_printCmd = new RelayCommand<object>((param) =>
                  {
                      // This check repeats the canExecute test below because ICommand.Execute can
                      // be called without CanExecute being consulted first.
                      if (!((App)Application.Current).LicenseCheck)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.DemoVersionErrorMessage", null, true);
                          return;
                      }
                      this.PrintDocument();
                  },
                  (param) =>
                  {
                      return ((App)Application.Current).LicenseCheck;
                  }));
            }
        }

        private RelayCommand<object> _saveAsCmd;
        /// <summary>
        /// Only the canExecute test checks the license here. SaveAs itself does not check it, but
        /// the Save it calls does, after the file dialog.
        /// </summary>
        public ICommand SaveAsCmd
        {
            get
            {
                return _saveAsCmd ??
                  (_saveAsCmd = new RelayCommand<object>((param) =>
                  {
                      SaveAs();
                  },
                  (param) =>
                  {
                      return ((App)Application.Current).LicenseCheck;
                  }));
            }
        }

        private RelayCommand<object> _saveAsTemplateCmd;
        /// <summary>
        /// Saves the current document as the user template once the license check passes and the
        /// user confirms.
        /// </summary>
        public ICommand SaveAsTemplateCmd
        {
            get
            {
                return _saveAsTemplateCmd ??
                  (_saveAsTemplateCmd = new RelayCommand<object>((param) =>
                  {
                      // The license is checked before the confirmation dialog, so an unlicensed
                      // user never reaches the template question.
                      if (!((App)Application.Current).LicenseCheck)
                      {
                          ErrorHandling.DisplayErrorMessage("ui.DemoVersionErrorMessage", null, true);
                          return;
                      }
                      UniformMessageDialog dialog1 = new UniformMessageDialog("AskSaveAsTemplate", "WPSMaker",
                          new BitmapImage(new Uri("pack://application:,,,/WPSMaker;component/Resources/Icons/FileNew.png")), true, "Save", "Cancel");
                      dialog1.Owner = Application.Current.MainWindow;
                      dialog1.ShowDialog();
                      // Only a Result of 0 writes the template. Any other result closes the dialog
                      // and changes nothing.
                      if (dialog1.Result == 0)
                      {
                          // FilePath and WasSaved are pointed at the user template for one Save,
                          // which then writes there without a dialog. Both are restored
                          // afterwards, even when Save fails, and so is the dirty flag Save
                          // clears, since the document's own file was not written.
                          string fileBeforPath = this.WpsDocumentVM.FilePath;
                          bool wasSavedBefore = this.WpsDocumentVM.WasSaved;
                          bool wasDirtyBefore = this.wpsDocument.IsDirty;
                          this.WpsDocumentVM.FilePath = ResourceValues.DocumentTemplates.USER_FILE_PATH;
                          this.WpsDocumentVM.WasSaved = true;
                          this.Save();
                          this.WpsDocumentVM.FilePath = fileBeforPath;
                          this.WpsDocumentVM.WasSaved = wasSavedBefore;
                          if (wasDirtyBefore)
                          {
                              this.wpsDocument.MakeDirty();
                          }
                      }
                  }));
            }
        }

        private RelayCommand<object> _saveCmd;
        /// <summary>
        /// The license is tested in canExecute here, and again inside Save.
        /// </summary>
        public ICommand SaveCmd
        {
            get
            {
                return _saveCmd ??
                  (_saveCmd = new RelayCommand<object>((param) =>
                  {
                      this.Save();
                  },
                  (param) =>
                  {
                      return ((App)Application.Current).LicenseCheck;
                  }));
            }
        }

        #endregion

        /// <summary>
        /// Returns true only when the user picks a file and the following Save succeeds. Cancelling
        /// the dialog returns false and leaves FilePath and WasSaved untouched.
        /// </summary>
        public bool SaveAs()
        {
            SaveFileDialog dialog = new SaveFileDialog();
            // The dialog starts from the current path. For a new document, that is the localized
            // placeholder name set by NewDocument.
            dialog.FileName = WpsDocumentVM.FilePath;
            dialog.DefaultExt = ".wpsx";
            dialog.Filter = System.String.Format("{0:s}|*{1:s}", UILocalizer.Instance.LocalizeWithUIPrefix("WPSDocuments"), ".wpsx");
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                WpsDocumentVM.FilePath = dialog.FileName;
                WpsDocumentVM.WasSaved = true;
                // WasSaved is now true, so this Save takes the direct write branch and does not
                // come back to SaveAs.
                return Save();
            }
            return false;
        }

        /// <summary>
        /// Returns true when the caller may drop the current document: there is none, it has no
        /// unsaved changes, the user chose not to save, or the save succeeded.
        /// </summary>
        private bool Close()
        {
            if (WpsDocumentVM != null)
            {
                if (WpsDocumentVM.Dirty)
                {
                    WPSCommon.View.Dialogs.UnsavedChangesDialog dialog = new WPSCommon.View.Dialogs.UnsavedChangesDialog(WpsDocumentVM.FilePath);
                    dialog.Owner = Application.Current.MainWindow;
                    dialog.ShowDialog();
                    // Cancel stops the caller, and Save makes the result depend on the save. Any
                    // other result returns true and drops the changes.
                    if (dialog.Result == UnsavedChangesDialogResult.Cancel)
                    {
                        return false;
                    }
                    else if (dialog.Result == UnsavedChangesDialogResult.Save)
                    {
                        // A failed save or a failed license check returns false here, so the
                        // caller does not discard the unsaved document.
                        return Save();
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Writes the document if it has a file path, otherwise asks for one. It returns false
        /// without writing when the license check fails.
        /// </summary>
        private bool Save()
        {
            // check if the user has a valid license
            if (!((App)Application.Current).LicenseCheck)
            {
                ErrorHandling.DisplayErrorMessage("ui.DemoVersionErrorMessage", null, true);
                return false;
            }

            // Documents that were opened from a file or already saved write straight to FilePath.
            // The rest, such as new documents, go through the SaveAs dialog.
            if (this.WpsDocumentVM.WasSaved)
            {
                try
                {
                    this.SaveDocument();
                    return true;
                }
                catch (Exception ex)
                {
                    // After the error is shown, control falls through to the final return false,
                    // so callers treat the save as failed.
                    ErrorHandling.DisplayErrorMessage("ui.SorryTheFileCouldNotBeSaved", ex, true);
                }
            }
            else
            {
                // SaveAs sets WasSaved before calling Save again, so this recursion goes only one
                // level deep.
                return SaveAs();
            }
            return false;
        }
    }
}
