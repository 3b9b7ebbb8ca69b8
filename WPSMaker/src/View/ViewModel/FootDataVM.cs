/*
 * Wraps the document's foot data and exposes its parameters as a bindable collection.
 */
using System.ComponentModel;

using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Util;

namespace WPSMaker.View.ViewModel
{
    public class FootDataVM : PropertyChangedBase, INotifyPropertyChanged
    {
        WpsDocumentVM wpsDocumentVM;
        WPSMaker.Domain.FootData footData;

        public ObservableCollection<ParameterVM> ParameterVMs;

        public FootDataVM(WPSMaker.Domain.FootData footData,WpsDocumentVM wpsDocumentVM)
        {
            this.wpsDocumentVM = wpsDocumentVM;
            this.footData = footData;
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            // One ParameterVM per domain parameter, in the same order. The null argument is the
            // layer, which foot data does not have.
            footData.Parameters.ForEach(e => this.ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, null)));
        }

    }
}
