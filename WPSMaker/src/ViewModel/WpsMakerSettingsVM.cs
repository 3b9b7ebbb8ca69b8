/*
 * Holds user-wide settings, stored in the shared UserSettingsManager data, alongside commands that
 * open the default-settings and document-settings dialogs for one document. The constructor stores
 * its collaborators, fills the language list and preselects the stored UI language. Only then does
 * it subscribe to its own PropertyChanged, so the preselection does not trigger a language change.
 * After that, setting SelectedLanguage runs SelectLanguageCmd, which stores the new UI language
 * and shows a modal notice. Failures inside the commands show an error message and end the
 * process.
 */
using System;
using System.Collections.ObjectModel;
using WPSMaker.Domain;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.Domain.Interface;
using WPSMaker.Model;
using WPSMaker.View.Dialogs;
using System.Windows;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Settings for WpsMaker within a document or over all documents
    /// </summary>
    public class WpsMakerSettingsVM : ViewModelBase
    {
        #region Felder

        private ObservableCollection<String> _availableLanguages;
        private String _selectedLanguage;
        /// <summary>
        /// Passed unchanged to DocumentSettingsDialog.
        /// </summary>
        private StylingSettings stylingSettings;
        private IWpsDocumentActions wpsDocActions;
        /// <summary>
        /// The document viewmodel whose style sheet is regenerated after the document-settings
        /// dialog closes.
        /// </summary>
        private WpsDocumentVM wpsDocumentVM;

        #endregion Felder

        #region Konstruktoren

        public WpsMakerSettingsVM(WpsDocumentVM wpsDocumentVM, StylingSettings stylingSettings, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            this.wpsDocumentVM = wpsDocumentVM;
            this.stylingSettings = stylingSettings;

            InitComponents();
            RegisterEventHandlers();
        }

        #endregion Konstruktoren

        #region Eigenschaften

        public ObservableCollection<String> AvailableLanguages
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
                    RaisePropertyChanged("AvailableLanguages");
                }
            }
        }

        /// <summary>
        /// Backed directly by the shared user settings data, and unlike UseDarkFieldHighlightColor
        /// it requests no rebuild. Changes made to that data elsewhere raise no notification here.
        /// </summary>
        public Boolean DisplayFieldBorderOnMouseContact
        {
            get
            {
                return UserSettingsManager.Instance.Data.DisplayFieldBorderOnMouseContact;
            }
            set
            {
                if (value != UserSettingsManager.Instance.Data.DisplayFieldBorderOnMouseContact)
                {
                    UserSettingsManager.Instance.Data.DisplayFieldBorderOnMouseContact = value;
                    RaisePropertyChanged("DisplayFieldBorderOnMouseContact");
                }
            }
        }

        public String SelectedLanguage
        {
            get
            {
                return _selectedLanguage;
            }
            set
            {
                if (_selectedLanguage != value)
                {
                    _selectedLanguage = value;
                    RaisePropertyChanged("SelectedLanguage");
                }
            }
        }

        public Boolean UseDarkFieldHighlightColor
        {
            get
            {
                return UserSettingsManager.Instance.Data.UseDarkFieldHighlightColor;
            }
            set
            {
                if (value != UserSettingsManager.Instance.Data.UseDarkFieldHighlightColor)
                {
                    UserSettingsManager.Instance.Data.UseDarkFieldHighlightColor = value;
                    // The new value is stored before Rebuild runs, and the notification follows
                    // the rebuild.
                    wpsDocActions.Rebuild();
                    RaisePropertyChanged("UseDarkFieldHighlightColor");
                }
            }
        }

         #region openDefaultSettingsCmd

        RelayCommand<Object> _openDefaultSettingsCmd;

        public System.Windows.Input.ICommand OpenDefaultSettingsCmd
        {
            get
            {
                if (_openDefaultSettingsCmd == null)
                {
                    _openDefaultSettingsCmd = new RelayCommand<Object>(param =>
                    {
                        try
                        {
                            // The dialog receives this viewmodel, and ShowDialog blocks until the
                            // dialog closes. Any exception ends the process with exit code 1.
                            DefaultSettingsDialog defaultSettingsDialog = new DefaultSettingsDialog(this);
                            defaultSettingsDialog.Owner = Application.Current.MainWindow;
                            defaultSettingsDialog.ShowDialog();
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            Environment.Exit(1);
                        }
                    });
                }
                return _openDefaultSettingsCmd;
            }
        }

        #endregion openDefaultSettingsCmd

        #region openDocumentSettingsCmd

        RelayCommand<Object> _openDocumentSettingsCmd;

        public System.Windows.Input.ICommand OpenDocumentSettingsCmd
        {
            get
            {
                if (_openDocumentSettingsCmd == null)
                {
                    _openDocumentSettingsCmd = new RelayCommand<Object>(param =>
                    {
                        try
                        {
                            DocumentSettingsDialog docSettingsDialog = new DocumentSettingsDialog(wpsDocumentVM, stylingSettings, wpsDocActions);
                            docSettingsDialog.Owner = Application.Current.MainWindow;
                            docSettingsDialog.ShowDialog();

                            // Runs after the modal dialog closes, however it was closed. The style
                            // sheet is regenerated from StyleSettingsVM before the rebuild, so the
                            // rebuild can use the updated StyleSheet.
                            wpsDocumentVM.GenerateStyleSheet();
                            wpsDocActions.Rebuild();
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            Environment.Exit(1);
                        }
                    });
                }
                return _openDocumentSettingsCmd;
            }
        }

        #endregion openDocumentSettingsCmd

        #region selectLanguageCmd

        RelayCommand<String> _selectLanguageCmd;

        public System.Windows.Input.ICommand SelectLanguageCmd
        {
            get
            {
                if (_selectLanguageCmd == null)
                {
                    _selectLanguageCmd = new RelayCommand<String>(param =>
                    {
                        try
                        {
                            // Only a real change is stored, followed by a modal one-button
                            // message; nothing else is relocalised by this command.
                            if (UserSettingsManager.Instance.Data.UILanguage != param)
                            {
                                UserSettingsManager.Instance.Data.UILanguage = param;

                                Window messageWindow = new UniformMessageDialog("NewLanguageSettingsApplyAfterRestart", "WPSMaker", null, true, new String[] { "OK" });
                                // The owner is the first entry in Application.Current.Windows. If
                                // that collection is empty, the indexer throws and the catch below
                                // exits the process.
                                messageWindow.Owner = Application.Current.Windows[0];
                                messageWindow.ShowDialog();
                            }
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            Environment.Exit(1);
                        }
                    });
                }
                return _selectLanguageCmd;
            }
        }

        #endregion selectLanguageCmd

        #endregion Eigenschaften

        #region Private Methoden

        private void InitComponents()
        {
            AvailableLanguages = new ObservableCollection<string>(LocalizerBase.GetAvailableLanguages());

            // If the stored UI language is not in the list, IndexOf gives -1 and SelectedLanguage
            // stays null.
            int availableLanguageIndex = AvailableLanguages.IndexOf(UserSettingsManager.Instance.Data.UILanguage);
            if (availableLanguageIndex != -1)
            {
                SelectedLanguage = AvailableLanguages[availableLanguageIndex];
            }
        }

        private void RegisterEventHandlers()
        {
            // Executing the command does not assign SelectedLanguage, so this handler does not
            // re-enter itself. Each change to a different language runs the command, which ignores
            // a language equal to the stored one.
            PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "SelectedLanguage")
                {
                    SelectLanguageCmd.Execute(SelectedLanguage);
                }
            };
        }

        #endregion Private Methoden
    }
}
