/*
 * Wraps a StyleSettings object for the view by creating one ParameterGroupVM for each entry in its
 * Styles list, in list order, with no layer. The collection is filled once and does not follow
 * later changes to Styles.
 */
using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Domain;

namespace WPSMaker.View.ViewModel
{
    public class StyleSettingsVM
    {
        private WpsDocumentVM wpsDocumentVM;
        private StyleSettings styleData;

        public ObservableCollection<ParameterGroupVM> ParameterGroupVMs;
        
        public StyleSettingsVM(StyleSettings styleData, WpsDocumentVM wpsDocumentVM = null)
        {
            this.styleData = styleData;
            this.wpsDocumentVM = wpsDocumentVM;

            ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();
            styleData.Styles.ForEach(pg => ParameterGroupVMs.Add(new ParameterGroupVM(pg, wpsDocumentVM, null)));
        }
    }
}
