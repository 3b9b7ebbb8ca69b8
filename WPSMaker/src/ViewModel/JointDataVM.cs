/*
 * Presents a JointData model through a remarks view model, a drawing view model that receives this
 * object, and layer and pass view models kept in step with the model's collections. Both
 * collections are mirrored through CollectionChanged handlers. Each added item gets a new view
 * model inserted at the reported index, and each removed item drops the view model whose model
 * equals it. Layer changes also refresh the three derived layer properties; pass changes raise
 * nothing extra.
 */
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.ViewModel.JointDesignVMs;

namespace WPSMaker.ViewModel
{
    public class JointDataVM : ViewModelBase
    {
        private RemarksVM _remarkVM;
        private JointDrawingVM _jointDrawingVM;
        private JointData jointData;
        private ThermalEfficiencySettings thermalEfficiencySettings;
        private IWpsDocumentActions wpsDocActions;

        public JointDataVM(JointData jointData, ThermalEfficiencySettings thermalEfficiencySettings, IWpsDocumentActions wpsDocActions)
        {
            this.thermalEfficiencySettings = thermalEfficiencySettings;
            this.wpsDocActions = wpsDocActions;
            this.jointData = jointData;
            RemarkVM = new RemarksVM(jointData.Remark, wpsDocActions);
            JointDrawingVM = new JointDrawingVM(this, jointData.JointDrawing);

            LayerVMs = new ObservableCollection<LayerVM>();
            // The initial view models are built before the handler is attached, so existing layers
            // are not added a second time.
            jointData.Layers.ToList().ForEach(e => LayerVMs.Add(new LayerVM(e, thermalEfficiencySettings, wpsDocActions)));
            jointData.Layers.CollectionChanged += delegate(object s, NotifyCollectionChangedEventArgs e)
                {
                    if (e.NewItems != null)
                    {
                        foreach (Layer l in e.NewItems)
                        {
                            LayerVMs.Insert(e.NewStartingIndex,new LayerVM(l, thermalEfficiencySettings, wpsDocActions));
                        }
                    }
                    if (e.OldItems != null)
                    {
                        foreach (Layer l in e.OldItems)
                        {
                            // If no view model matches, FirstOrDefault gives null and Remove finds
                            // nothing to remove. For a replace, the new view model is inserted
                            // first and the old one is removed after it.
                            LayerVMs.Remove(LayerVMs.FirstOrDefault(i => i.EqualsModel(l)));
                        }
                    }
                    // LayerVMsWithProcess123 is recomputed on every read, so these notifications
                    // are what make bound views read it again.
                    RaisePropertyChanged("IsHasLayer");
                    RaisePropertyChanged("IsHasLayerProcess123");
                    RaisePropertyChanged("LayerVMsWithProcess123");
                };

            PassVMs = new ObservableCollection<PassVM>();
            jointData.Passes.ToList().ForEach(e => PassVMs.Add(new PassVM(e, wpsDocActions)));
            jointData.Passes.CollectionChanged += delegate(object s, NotifyCollectionChangedEventArgs e)
                {
                    if (e.NewItems != null)
                    {
                        foreach (Pass p in e.NewItems)
                        {
                            PassVMs.Insert(e.NewStartingIndex, new PassVM(p, wpsDocActions));
                        }
                    }
                    if (e.OldItems != null)
                    {
                        foreach (Pass p in e.OldItems)
                        {
                            PassVMs.Remove(PassVMs.FirstOrDefault(i => i.EqualsModel(p)));
                        }
                    }
                };
        }

        public bool IsHasLayer
        {
            get
            {
                if(LayerVMs.Count>0)
                {
                    return true;
                }
                return false;
            }
        }

        public bool IsHasLayerProcess123
        {
            get
            {
                // Evaluates LayerVMsWithProcess123, which filters all layers again each time.
                if (LayerVMsWithProcess123.Count > 0)
                {
                    return true;
                }
                return false;
            }
        }

        public JointDrawingVM JointDrawingVM
        {
            get { return _jointDrawingVM; }
            set { SetProperty(ref _jointDrawingVM, value, "JointDrawingVM"); }
        }

        public ObservableCollection<LayerVM> LayerVMs { get; private set; }

        public System.Collections.Generic.List<LayerVM> LayerVMsWithProcess123
        {
            // Builds a new list on every read. Layers without a welding process are left out; the
            // rest are kept only when the process Number is the string "123".
            get { return LayerVMs.Where(layer => layer.WeldingProcessVM != null ? layer.WeldingProcessVM.Number == "123" : false).ToList(); }
        }

        public ObservableCollection<PassVM> PassVMs { get; private set; }

        public RemarksVM RemarkVM
        {
            get { return _remarkVM; }
            set { SetProperty(ref _remarkVM, value, "RemarkVM"); }
        }
    }
}
