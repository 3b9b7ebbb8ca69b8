/*
 * Wraps each style parameter group of a StyleSettings in a ParameterGroupVM. Every wrapper gets
 * the same document actions, which may be null. The collection is filled once, in the constructor.
 */
using System.Collections.ObjectModel;
using WPSMaker.Domain;

namespace WPSMaker.ViewModel
{
    using WPSMaker.Domain.Interface;

    public class StyleSettingsVM
    {
        private StyleSettings styleData;

        public ObservableCollection<ParameterGroupVM> ParameterGroupVMs;

        private IWpsDocumentActions wpsDocActions;

        public StyleSettingsVM(StyleSettings styleData, IWpsDocumentActions wpsDocActions = null)
        {
            this.wpsDocActions = wpsDocActions; 
            this.styleData = styleData;
            ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();
            styleData.Styles.ForEach(pg =>
                {
                    ParameterGroupVMs.Add(new ParameterGroupVM(pg, wpsDocActions));
                });
        }
    }
}
