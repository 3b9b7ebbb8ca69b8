/*
 * Wraps a FootData model for binding. The constructor creates one ParameterVM per model parameter,
 * all sharing the same document actions, and builds the list only once.
 */
using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;

namespace WPSMaker.ViewModel
{
    public class FootDataVM : ViewModelBase
    {
        private FootData footData;

        public FootDataVM(FootData footData, IWpsDocumentActions wpsDocActions)
        {
            this.footData = footData;
            ParameterVMs = new ObservableCollection<ParameterVM>();
            this.footData.Parameters.ForEach( e => ParameterVMs.Add( new ParameterVM(e, wpsDocActions) ) );
        }

        public ObservableCollection<ParameterVM> ParameterVMs;
    }
}
