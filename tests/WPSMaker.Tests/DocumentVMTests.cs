/*
 * Drives the document logic and the layer, process and thermal efficiency view models directly,
 * the way the document's commands would. It then checks what reaches the document: the dirty flag,
 * parameter values, layer names, hidden fields and the computed heat input. Each test starts from
 * NewDocument, which clears the dirty flag, so any dirtiness seen later comes from the step under
 * test.
 */
using System;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Util;
using WPSMaker.ViewModel;
using Xunit;

namespace WPSMaker.Tests
{
    /// <summary>
    /// WpsDocumentVM cannot be loaded under Mono: it holds a MainWindowVM (fields of WPF types) and
    /// builds a JointDataVM whose JointDrawingVM holds a WPF DxfModelUC. Its commands hand the
    /// document itself to WpsDocumentLogic as the document actions; these tests take that path,
    /// with the layer view models the JointDataVM builds.
    /// </summary>
    [Collection("Program")]
    public class DocumentVMTests : InstalledProgram
    {
        private static LayerVM LayerVM(WpsDocument document, Layer layer)
        {
            // The document's thermal efficiency settings are handed in. The heat input tests set
            // the efficiency for process 123 on this same settings object through a separate view
            // model.
            return new LayerVM(layer, document.ThermalEfficiencySettings, document);
        }

        private static ParameterVM Electrical(WeldingProcessVM process, int electrode, string name)
        {
            // Electrode n is the n-th group named ElectricalParameters, so index 1 exists only
            // once a second electrode is there. ElementAt throws when the index is past the last
            // such group.
            var group = process.ParameterGroupVMs.Where(g => g.Name == "ElectricalParameters").ElementAt(electrode);
            return ModelTreeHelper.GetParameterVMForName(name, group.ParameterVMs);
        }

        [Fact]
        public void LayerCommandMakesTheDocumentDirty()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);

            WpsDocumentLogic.AddNewLayer(document, document, null);

            // NewDocument reset the flag, so true here comes from adding the layer alone.
            Assert.True(document.IsDirty);
        }

        /// <summary>
        /// Electrodes belong to process 123; the view model of the process follows the electrode
        /// list and the heat input sums the electrodes.
        /// </summary>
        [Fact]
        public void ElectrodeCommandsFollowTheProcessViewModelAndTheHeatInput()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            var layerVM = LayerVM(document, document.JointData.Layers[0]);
            WpsDocumentLogic.SetWeldingProcessForLayer(layerVM.Layer, "123", document);
            var process = layerVM.WeldingProcessVM;
            var heatInput = ModelTreeHelper.GetParameterVMForName("HeatInput", process.ParameterVMs);
            // The efficiency is set to 1 so that the expected figures below rest on current,
            // voltage and travel speed.
            ModelTreeHelper.GetParameterVMForName("123", new ThermalEfficiencySettingsVM(document.ThermalEfficiencySettings, document).ParameterVMs).Value = "1";
            Electrical(process, 0, "WeldingCurrent").Value = "200";
            Electrical(process, 0, "WeldingVoltage").Value = "30";
            Electrical(process, 0, "TravelSpeed").Value = "40";
            // Both ends of the range are equal because each value was entered as a single number.
            Assert.Equal("9 - 9", heatInput.Value);

            WpsDocumentLogic.AddNewElectrode(layerVM.Layer, document);
            Electrical(process, 1, "WeldingCurrent").Value = "100";
            Electrical(process, 1, "WeldingVoltage").Value = "20";
            // The second electrode adds 100 × 20 = 2000 to the first one's 200 × 30 = 6000. Then 9
            // × 8000 / 6000 gives the expected 12, with only the first electrode's travel speed
            // set.
            Assert.Equal("12 - 12", heatInput.Value);

            WpsDocumentLogic.RemoveLastElectrode(layerVM.Layer, document);
            // Removing the electrode drops its share again.
            Assert.Equal("9 - 9", heatInput.Value);
        }

        /// <summary>
        /// An opened document, a language switch or a template: the view model of the process is
        /// made when the second electrode already exists.
        /// </summary>
        [Fact]
        public void HeatInputFollowsAnElectrodeThatExistedBeforeTheViewModel()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            var layer = document.JointData.Layers[0];
            WpsDocumentLogic.SetWeldingProcessForLayer(layer, "123", document);
            WpsDocumentLogic.AddNewElectrode(layer, document);
            // The view model is built only now, when both electrodes already exist. It must
            // therefore pick up the second electrode group from the model, not from an add
            // command.
            var process = LayerVM(document, layer).WeldingProcessVM;
            ModelTreeHelper.GetParameterVMForName("123", new ThermalEfficiencySettingsVM(document.ThermalEfficiencySettings, document).ParameterVMs).Value = "1";
            Electrical(process, 0, "WeldingCurrent").Value = "200";
            Electrical(process, 0, "WeldingVoltage").Value = "30";
            Electrical(process, 0, "TravelSpeed").Value = "40";

            Electrical(process, 1, "WeldingCurrent").Value = "100";
            Electrical(process, 1, "WeldingVoltage").Value = "20";

            Assert.Equal("12 - 12", ModelTreeHelper.GetParameterVMForName("HeatInput", process.ParameterVMs).Value);
        }

        [Fact]
        public void ValueSetThroughParameterVMLandsInTheDocumentAndBadTextIsRefused()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            var layer = document.JointData.Layers[0];
            var layerVM = LayerVM(document, layer);
            var passNumber = ModelTreeHelper.GetParameterVMForName("TestPassNumber", layerVM.ParameterVMs);
            string changed = null;
            layerVM.PropertyChanged += (s, e) => changed = e.PropertyName;

            // The pair is entered high to low; the document stores it in ascending order, and the
            // layer name shows it that way.
            passNumber.Value = "4 - 2";
            Assert.Equal(new object[] { 2, 4 }, ModelTreeHelper.GetParameterForName("TestPassNumber", layer.Parameters).Values);
            Assert.Equal("2 - 4", layerVM.Name);
            Assert.Equal("Name", changed);
            Assert.True(document.IsDirty);

            document.ResetDirty();
            // 99999999999 is beyond the int range, so the assignment throws. The stored text and
            // the dirty flag stay as they were.
            Assert.Throws<OverflowException>(() => passNumber.Value = "99999999999");
            Assert.Equal("2 - 4", passNumber.Value);
            Assert.False(document.IsDirty);

            // Whitespace-only text clears the values instead of being refused.
            passNumber.Value = " ";
            Assert.Empty(ModelTreeHelper.GetParameterForName("TestPassNumber", layer.Parameters).Values);
        }

        /// <summary>
        /// "Show empty fields" (WpsDocumentVM) hides or shows the layer parameters through Hide.
        /// </summary>
        [Fact]
        public void HidingEmptyFieldsKeepsFilledOnesAndMakesTheDocumentDirty()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            var parameters = LayerVM(document, document.JointData.Layers[0]).ParameterVMs;
            var passNumber = ModelTreeHelper.GetParameterVMForName("TestPassNumber", parameters);
            passNumber.Value = "1";
            // These are collected before hiding: every parameter still blank after the pass number
            // was filled.
            var empty = parameters.Where(p => string.IsNullOrWhiteSpace(p.Value)).ToList();
            Assert.NotEmpty(empty);
            document.ResetDirty();

            // Hide(false) hides the blank parameters and leaves the filled ones visible. The
            // change counts as an edit of the document.
            parameters.ToList().ForEach(p => p.Hide(false));
            Assert.All(empty, p => Assert.True(p.Hidden));
            Assert.False(passNumber.Hidden);
            Assert.True(document.IsDirty);

            // Hide(true) shows every parameter again, blank or not.
            parameters.ToList().ForEach(p => p.Hide(true));
            Assert.All(parameters, p => Assert.False(p.Hidden));
        }
    }
}
