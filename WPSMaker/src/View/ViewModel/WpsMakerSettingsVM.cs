/*
 * Backs the application settings UI. It offers the available interface languages, preselects the
 * stored one, and records a new choice in the user settings with a message that it takes effect
 * after a restart. Two commands open the default and current settings dialogs as modal children of
 * the main window. After the current-settings dialog closes, the active document's style sheet is
 * regenerated and its layout rebuilt. As in the document view model, an exception shows a fixed
 * message and ends the process.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.View.Dialogs;
using WPSMaker.Model;

namespace WPSMaker.View.ViewModel
{
    public class WpsMakerSettingsVM : PropertyChangedBase, INotifyPropertyChanged
    {
        #region Fields

        /// <summary>
        /// The parent view model supplies the owner window for the dialogs and the document view
        /// model that is active at the time.
        /// </summary>
        private MainWindowVM wpsMakerVM;

        private ObservableCollection<string> _availableLanguages;
        private string _initialLanguage;

        #endregion Fields

        #region Constructors

        public WpsMakerSettingsVM(MainWindowVM wpsMakerVM)
        {
            this.wpsMakerVM = wpsMakerVM;

            AvailableLanguages = new ObservableCollection<string>(LocalizationManager.GetAvailableLanguages());
            // IndexOf returns -1 when the stored language is not in the list. In that case
            // InitialLanguage stays null and no entry is preselected.
            var languageindex = AvailableLanguages.IndexOf(UserSettingsManager.Instance.Data.UILanguage);
            if (languageindex != -1)
                this.InitialLanguage = AvailableLanguages[languageindex];
        }
        #endregion Constructors

        #region Properties

        public ObservableCollection<string> AvailableLanguages
        {
            get
            {
                return _availableLanguages;
            }
            set
            {
                if (_availableLanguages != value)
                {
                    _availableLanguages = value;
                    OnPropertyChanged("AvailableLanguages");
                }
            }
        }

        public string InitialLanguage
        {
            get
            {
                return _initialLanguage;
            }
            set
            {
                if (_initialLanguage != value)
                {
                    _initialLanguage = value;
                    OnPropertyChanged("InitialLanguage");
                }
            }
        }

        #endregion Properties

        #region Commands

        public ICommand SelectLanguageCmd
        {
            get
            {
                if (_selectLanguageCmd == null)
                    _selectLanguageCmd =
                        new RelayCommand<string>((param) =>
                    {
                        try
                        {
                            // Picking the language that is already stored does nothing. Otherwise
                            // the new value is only written to the user settings and the running
                            // UI keeps its current language.
                            if (UserSettingsManager.Instance.Data.UILanguage != param)
                            {
                                UserSettingsManager.Instance.Data.UILanguage = param;
                                MessageBox.Show(LocalizationManager.Instance.Localize("NewLanguageSettingsApplyAfterRestart"), LocalizationManager.Instance.Localize("WPSMaker"));
                            }
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            System.Environment.Exit(1);
                        }
                    });
                return _selectLanguageCmd;
            }
        }
        private RelayCommand<string> _selectLanguageCmd;

        public ICommand OpenDefaultSettingsCmd
        {
            get
            {
                // The command is created on first access with the null-coalescing operator and
                // reused after that.
                return _openDefaultSettingsCmd ?? (_openDefaultSettingsCmd =
                    new RelayCommand<object>((param) =>
                    {
                        try
                        {
                            // ShowDialog blocks until the dialog closes. This view model is passed
                            // to the dialog rather than a document.
                            var dialog = new DefaultSettingsDialog(this) { Owner = wpsMakerVM.MainWindow };
                            dialog.ShowDialog();
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            System.Environment.Exit(1);
                        }
                    }));
            }
        }
        private RelayCommand<object> _openDefaultSettingsCmd;

        public ICommand OpenCurrentSettingsCmd
        {
            get
            {
                return _openCurrentSettingsCmd ?? (_openCurrentSettingsCmd =
                    new RelayCommand<object>((param) =>
                    {
                        try
                        {
                            // The document view model is read from the parent each time the
                            // command runs, so the dialog always edits the document that is active
                            // then.
                            var dialog = new CurrentSettingsDialog(wpsMakerVM.WpsDocumentVM) { Owner = wpsMakerVM.MainWindow };
                            dialog.ShowDialog();
                            // Runs after ShowDialog returns, whatever the dialog result is. The
                            // style sheet is regenerated before the layout command runs.
                            wpsMakerVM.WpsDocumentVM.GenerateStyleSheet();
                            // The null argument is ignored by UpdateLayoutCmd, which only rebuilds
                            // when the document has a builder.
                            wpsMakerVM.WpsDocumentVM.UpdateLayoutCmd.Execute(null);
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            System.Environment.Exit(1);
                        }
                    }));
            }
        }
        private RelayCommand<object> _openCurrentSettingsCmd;
        #endregion Commands
    }
}
