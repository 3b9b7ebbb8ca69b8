/*
 * Wraps a ParameterGroup for binding. It exposes the group's metadata name both raw and localized,
 * along with its multiplicity. It creates one ParameterVM per parameter, in the group's order. The
 * document and layer view models passed in go unchanged to every child, so an edit in any child
 * flags the same document and notifies the same layer.
 */
using WPSMaker.Domain;
using System.ComponentModel;
using WPSMaker.Util;
using System.Collections.ObjectModel;
using WPSCommon.Util;

namespace WPSMaker.View.ViewModel
{
    public class ParameterGroupVM : PropertyChangedBase, INotifyPropertyChanged
    {
        WpsDocumentVM wpsDocumentVM;
        LayerVM layerVM;

        ParameterGroup parameterGroup;
        public ParameterGroup ParameterGroup
        {
            get { return parameterGroup; }
        }

        public ParameterGroupVM(ParameterGroup parameterGroup, WpsDocumentVM wpsDocumentVM = null, LayerVM layerVM = null)
        {
            this.layerVM = layerVM;
            this.wpsDocumentVM = wpsDocumentVM;
            this.parameterGroup = parameterGroup;

            // Filled only here; the private setter keeps outside code from swapping the
            // collection.
            ParameterVMs = new ObservableCollection<ParameterVM>();

            parameterGroup.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, layerVM)));
        }

        public string Name
        {
            get { return parameterGroup.Metadata.Name; }
        }

        public string DisplayName
        {
            get { return LocalizationManager.Instance.Localize(parameterGroup.Metadata.Name); }
        }

        public int Multiplicity
        {
            get { return parameterGroup.Metadata.Multiplicity; }
        }

        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }
    }
}
