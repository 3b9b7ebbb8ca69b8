/*
 * Wraps a WeldingProcess for the view. Its parameters become ParameterVMs once. Its parameter
 * groups become ParameterGroupVMs that are kept in step with the domain collection through its
 * CollectionChanged event. Number and Name come straight from the metadata, while ShortName and
 * Label pass metadata strings through localization.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using WPSCommon.Util;
using WPSMaker.Domain;

namespace WPSMaker.View.ViewModel
{
    public class WeldingProcessVM
    {
        private WpsDocumentVM wpsDocumentVM;
        private LayerVM layerVM;

        private WeldingProcess weldingProcess;
        public WeldingProcess WeldingProcess
        {
            get
            {
                return weldingProcess;
            }
        }

        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }

        public ObservableCollection<ParameterGroupVM> ParameterGroupVMs { get; private set; }

        public WeldingProcessVM(WeldingProcess weldingProcess, WpsDocumentVM wpsDocumentVM = null, LayerVM layerVM = null )
        {
            this.layerVM = layerVM;
            this.wpsDocumentVM = wpsDocumentVM;
            this.weldingProcess = weldingProcess;

            ParameterVMs = new ObservableCollection<ParameterVM>();
            weldingProcess.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, null)));

            ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();
            // The layer view model is passed only to the group view models; the parameter view
            // models get null.
            weldingProcess.ParameterGroups.ToList().ForEach(e => ParameterGroupVMs.Add(new ParameterGroupVM(e, wpsDocumentVM, layerVM)));

            // A Reset rebuilds the whole list from the domain collection. Other actions insert new
            // items at NewStartingIndex, then remove old items, so a Replace adds the new view
            // model before the old one is taken out.
            weldingProcess.ParameterGroups.CollectionChanged += new NotifyCollectionChangedEventHandler((s, e) =>
            {
                if (e.Action == NotifyCollectionChangedAction.Reset)
                {
                    ParameterGroupVMs.Clear();
                    weldingProcess.ParameterGroups.ToList().ForEach(g => ParameterGroupVMs.Add(new ParameterGroupVM(g, wpsDocumentVM, layerVM)));
                    return;
                }
                if (e.NewItems != null)
                {
                    foreach (ParameterGroup pg in e.NewItems)
                    {
                        ParameterGroupVMs.Insert(e.NewStartingIndex, new ParameterGroupVM(pg, wpsDocumentVM, layerVM));
                    }
                }
                if (e.OldItems != null)
                {
                    foreach (ParameterGroup pg in e.OldItems)
                    {
                        // The view model to remove is found by the reference of the ParameterGroup
                        // it wraps.
                        ParameterGroupVMs.Remove(ParameterGroupVMs.FirstOrDefault(i => i.ParameterGroup == pg));
                    }
                }
            });
        }

        public string Number
        {
            get
            {
                return weldingProcess.Metadata.Number;
            }
        }

        public string Name
        {
            get
            {
                return weldingProcess.Metadata.Name;
            }
        }

        public string ShortName
        {
            get
            {
                return LocalizationManager.Instance.Localize(weldingProcess.Metadata.ShortName);
            }
        }

        public string Label
        {
            get
            {
                // Label localizes the full Name, while ShortName localizes the short name, so both
                // metadata strings act as localization keys.
                return LocalizationManager.Instance.Localize(Name);
            }
        }
    }
}
