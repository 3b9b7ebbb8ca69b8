/*
 * Pairs one thermal efficiency parameter with the welding process it belongs to and keeps heat
 * input results in step with it. The process name for display comes from metadata whose number
 * matches the parameter's name. When the efficiency value changes, every layer that has a welding
 * process recalculates its heat input.
 */
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Model;

namespace WPSMaker.ViewModel
{
    public class WeldingProcessAndThermalEfficiencyVM
    {
        private IList<LayerVM> layerVMs;
        private string weldingProcessName;

        public WeldingProcessAndThermalEfficiencyVM(ParameterVM thermalEfficiencyVM, IList<LayerVM> layerVMs)
        {
            ThermalEfficiencyVM = thermalEfficiencyVM;
            this.layerVMs = layerVMs;

            InitComponents();
            RegisterEventHandlers();
        }

        public string LocalizedWeldingProcessName
        {
            get { return UILocalizer.Instance.LocalizeWithUIPrefix(weldingProcessName); }
        }

        public ParameterVM ThermalEfficiencyVM { get; private set; }

        private void InitComponents()
        {
            // First throws if no metadata entry's number equals the parameter name, so
            // construction fails for an unknown process.
            WeldingProcessMetadata weldingProcessMetadata = MetadataManager.Instance.Data.WeldingProcessMetadatas.First(e => e.Number == ThermalEfficiencyVM.Name);
            weldingProcessName = weldingProcessMetadata.Name;
        }

        private void RegisterEventHandlers()
        {
            this.ThermalEfficiencyVM.ValueChanged += new System.EventHandler((s, e) =>
            {
                // Every layer is recalculated, not just those using this process; layers without a
                // welding process are skipped.
                foreach (var layerVM in layerVMs)
                {
                    var weldingProcess = layerVM.WeldingProcessVM;
                    if (weldingProcess != null)
                    {
                        weldingProcess.UpdateHeatInputCalculation();
                    }
                }
            });
        }
    }
}
