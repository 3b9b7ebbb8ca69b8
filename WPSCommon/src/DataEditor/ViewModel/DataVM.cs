/*
 * Drives the data editor window: reads a CSV file, chooses a row table type by matching its header
 * line exactly, and writes the edited rows back under that same header. A file is opened through a
 * file dialog (OpenCmd) or a given path (LoadCmd); both set Path and then call LoadFile, which
 * keeps the header in currentCsvFirstLine for SaveFile. The current table sits in ListVM, and its
 * IsDirty flag links the commands: clearing sets it, a successful save resets it, and the closing
 * command reads it to decide whether to ask about unsaved changes.
 */
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Forms;

namespace WPSCommon.DataEditor.ViewModel
{

    public class DataVM : ViewModelBase
    {
        #region fields

        private RelayCommand<object> _clearCmd;
        private RelayCommand<CancelEventArgs> _closingCmd;
        private RelayCommand<string> _loadCmd;
        private RelayCommand<object> _openCmd;
        private RelayCommand<object> _saveCmd;

        /// <summary>
        /// Header line of the loaded file; SaveFile writes it back unchanged as the first line and
        /// uses its cell count to fill null rows.
        /// </summary>
        private string currentCsvFirstLine = null;

        private BaseListVM listVM;
        /// <summary>
        /// Window that LoadFile closes after a read or format error.
        /// </summary>
        private DataEditorMainWindow mainWindow;
        private string path;
        #endregion

        #region properties
        public DataVM(DataEditorMainWindow mainWindow)
        {
            this.mainWindow = mainWindow;

        }

        public ICommand ClearCmd
        {
            get
            {
                return GetRelayCommand<object>(ref _clearCmd, (param) =>
                    {
                        // With no table loaded, clearing does nothing.
                        if (ListVM != null)
                        {
                            ListVM.ClearRows();
                            // Clearing removes rows without any row raising PropertyChanged, so
                            // the flag has to be set here.
                            ListVM.IsDirty = true;
                        }

                    }, null);
            }
        }

        public ICommand ClosingCmd
        {
            get
            {

                return GetRelayCommand<CancelEventArgs>(ref _closingCmd, (param) =>
                {
                    //ask to save before closing the window
                    if (ListVM != null && ListVM.IsDirty)
                    {
                        // Save writes the file and lets the close go ahead only if the write succeeded;
                        // Cancel keeps the window open; any other result closes it without saving.
                        UnsavedChangesDialog unsavedDiag = new UnsavedChangesDialog(path);
                        // The dialog is owned by the application's main window, which may be a
                        // different window from the editor this view model drives.
                        unsavedDiag.Owner = System.Windows.Application.Current.MainWindow;
                        unsavedDiag.ShowDialog();

                        if (unsavedDiag.Result == UnsavedChangesDialogResult.Save)
                        {
                            SaveFile();
                            // SaveFile resets IsDirty only after a successful write, so a flag
                            // still set here means the save failed or was skipped for lack of a
                            // path, and the close is cancelled.
                            if (ListVM.IsDirty)
                            {
                                param.Cancel = true;
                            }
                        }
                        else if (unsavedDiag.Result == UnsavedChangesDialogResult.Cancel)
                        {
                            param.Cancel = true;
                        }
                    }
                }, null
                );
            }
        }

        public BaseListVM ListVM
        {
            get { return listVM; }
            set { SetProperty(ref listVM, value); }
        }

        public ICommand LoadCmd
        {
            get
            {

                return GetRelayCommand<string>(ref _loadCmd, (param) =>
                {
                    // Path is set first because LoadFile reads the path field.
                    Path = param;
                    LoadFile();
                }, null);
            }
        }

        public ICommand OpenCmd
        {
            get
            {
                return GetRelayCommand<object>(ref _openCmd, (param) =>
                {
                    {
                        OpenFileDialog openFileDiag = new OpenFileDialog();
                        openFileDiag.RestoreDirectory = true;
                        openFileDiag.DefaultExt = ".csv";
                        // The filter takes the form "<localized CSVFiles text>|*.csv".
                        openFileDiag.Filter = string.Format("{0:s}|*{1:s}",
                            UILocalizer.Instance.LocalizeWithUIPrefix("CSVFiles"), ".csv");
                        // Cancelling the dialog leaves Path and ListVM as they were, so a window
                        // opened this way stays open with no table.
                        if (openFileDiag.ShowDialog() == DialogResult.OK)
                        {
                            Path = openFileDiag.FileName;
                            LoadFile();
                        }
                    }
                }, null);
            }
        }

        public string Path
        {
            get { return path; }
            set { SetProperty(ref path, value); }
        }

        public ICommand SaveCmd
        {
            get
            {
                return GetRelayCommand<object>(ref _saveCmd, (param) =>
                {

                    SaveFile();
                }, null);
            }
        }

        #endregion

        #region methods

        private void LoadFile()
        {
            List<string> allLines = new List<string>();
            try
            {
                // If reading fails, allLines stays empty and the method returns after the error
                // handling below.
                allLines = File.ReadAllLines(path).ToList();
            }
            catch (Exception e)
            {
                ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", e, true);
                // LoadFile runs from the window's constructor, so the close is deferred until the
                // window has loaded.
                mainWindow.Loaded += (s, ev) => 
                    {
                        mainWindow.Close();
                    };
                
            }

            // An unreadable or empty file leaves ListVM unchanged.
            if (allLines.Count < 1)
            {
                return;
            }
            currentCsvFirstLine = allLines[0].ToString();

            //read and parse all data lines from the csv file
            List<List<string>> dataRows = new List<List<string>>();
            for (int i = 1; i < allLines.Count; i++)
            {
                if (!CSVParsing.IsEmpty(allLines[i]))   //don't try to interpret empty lines
                {
                    List<string> split = CSVParsing.DecomposeLine(allLines[i]);
                    dataRows.Add(split);
                }
            }

            try
            {
                //distinguish by different csv files
                if (currentCsvFirstLine == "Tradename;Manufacturer;Symbol;Reference;Designation;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO [%]")
                {
                    // The header must match character for character, including spaces and case. A
                    // matching table's constructor may still throw FormatException, as
                    // BaseMetalDataListVM does for rows that do not have two cells.
                    ListVM = new DataRow.GasListVM(dataRows);
                }
                else if (currentCsvFirstLine == "#Reference;Symbol;CO2 [%];O2 [%];Ar [%];He [%];H2 [%];N2 [%];NO[%];Prozesse")
                {
                    ListVM = new DataRow.GasDataListVM(dataRows);
                }
                else if (currentCsvFirstLine == "Group;Reference;Name;Number;Material")
                {
                    ListVM = new DataRow.BaseMetalListVM(dataRows);
                }
                else if (currentCsvFirstLine == "Group;Type of base material")
                {
                    ListVM = new DataRow.BaseMetalDataListVM(dataRows);
                }
                else if (currentCsvFirstLine == "Manufacturer;Tradename;Reference;Name;Number;Material")
                {
                    ListVM = new DataRow.FillerMetalListVM(dataRows);
                }
                else
                {
                    // An unknown header clears the table and takes the same format-error path.
                    ListVM = null;
                    throw new FormatException();
                }
            }
            catch (FormatException e)
            {
                // When a table constructor throws, the assignment never happens and ListVM keeps
                // its earlier value; the window closes once loaded in either case.
                ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemWithTheFileFormat", e, true);
                mainWindow.Loaded += (s, ev) =>
                    {
                        mainWindow.Close();
                    };
            }
        }

        private void SaveFile()
        {
            // Without a path or a table nothing is written, and IsDirty stays as it is.
            if (!string.IsNullOrWhiteSpace(Path) && listVM != null)
            {
                List<string> lines = new List<string>();
                lines.Add(currentCsvFirstLine);

                List<List<string>> dataRows = listVM.Save();

                //parse dataRows
                for (int i = 0; i < dataRows.Count; i++)
                {
                    // A null row is filled with one empty string per header column, e.g. five for
                    // a five-column header; that row is then all blank, so the check below leaves
                    // it out.
                    if (dataRows[i] == null)
                    {
                        //write empty line
                        dataRows[i] = new List<string>();

                        // Fills the row with one empty cell per header column.
                        CSVParsing.DecomposeLine(currentCsvFirstLine).ForEach(j => dataRows[i].Add(string.Empty));
                    }
                    // Rows whose cells are all null or whitespace are not written. A fully cleared
                    // table saves as the header alone, and reloading such a base metal file yields
                    // one blank row.
                    if (!dataRows[i].All(s => String.IsNullOrWhiteSpace(s)))
                    {
                        lines.Add(CSVParsing.ComposeLine(dataRows[i]));
                    }
                }

                //write to file
                try
                {
                    // Replaces the whole file with the header plus the kept rows.
                    File.WriteAllLines(path, lines.ToArray());
                    ListVM.IsDirty = false;
                }
                catch (Exception e)
                {
                    ErrorHandling.DisplayErrorMessage("ui.SorryThereWasAProblemAccessingTheFile", e, true);
                }
            }
        }
        #endregion
    }
}
