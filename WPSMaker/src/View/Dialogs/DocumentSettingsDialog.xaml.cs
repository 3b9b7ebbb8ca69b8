/*
 * Window code-behind whose only work is to give the dialog a DocumentSettingsDialogVM as its
 * DataContext, built from the document view model, styling settings and document actions.
 */
using System.Windows;

namespace WPSMaker.View.Dialogs
{
    public partial class DocumentSettingsDialog : Window
    {
        public DocumentSettingsDialog(ViewModel.WpsDocumentVM wpsDocumentVM, Domain.StylingSettings stylingSettings, Domain.Interface.IWpsDocumentActions wpsDocActions)
        {
            InitializeComponent();
            DataContext = new ViewModel.DocumentSettings.DocumentSettingsDialogVM(wpsDocumentVM, stylingSettings, wpsDocActions);
        }   
    }
}
