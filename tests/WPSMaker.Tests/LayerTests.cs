/*
 * Tests the layer, electrode, weaving and heat-input logic of WpsDocumentLogic, LayerVM and
 * WeldingProcess, and the text-to-values parsing of ParameterValueUtil. Each test builds its own
 * document with CreateNew(addNewLayer: true), so it starts with one layer. The statically imported
 * P and G look up a parameter by name, and the parameter list of the index-th group of a given
 * name in a process. The metadata those lookups depend on is loaded once by ProgramFixture for the
 * shared collection.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.Util;
using WPSMaker.ViewModel;
using Xunit;
using static WPSMaker.Tests.ProgramFixture;

namespace WPSMaker.Tests
{
    /// <summary>
    /// The "Program" collection's fixture loads the shipped metadata and sets the invariant
    /// culture, which the parameter names and the "1.5"-style expectations below depend on.
    /// </summary>
    [Collection("Program")]
    public class LayerTests
    {
        /// <summary>
        /// Each electrode is one group of the named kind, so counting "ElectricalParameters" groups
        /// counts electrodes.
        /// </summary>
        private static int Count(WeldingProcess wp, string group)
        {
            return wp.ParameterGroups.Count(g => g.Metadata.Name == group);
        }

        [Fact]
        public void LayersAreAddedDuplicatedAndRemoved()
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);
            // Every RebuildRequired event is counted; the test expects four over setting the
            // process, the two additions and the removal.
            int rebuilds = 0;
            doc.RebuildRequired += (s, e) => rebuilds++;
            Layer first = doc.JointData.Layers[0];
            WpsDocumentLogic.SetWeldingProcessForLayer(first, "141", doc);
            P("TestPassNumber", first.Parameters).Value = "1";

            // With a source layer AddNewLayer appends a duplicate; without one it appends a blank
            // layer with no process, as the order asserted next shows.
            Layer copy = WpsDocumentLogic.AddNewLayer(doc, doc, first);
            Layer blank = WpsDocumentLogic.AddNewLayer(doc, doc);

            Assert.Equal(new[] { first, copy, blank }, doc.JointData.Layers);
            Assert.Equal("141", copy.WeldingProcess.Metadata.Number);
            Assert.Null(blank.WeldingProcess);
            // A blank layer gets one parameter for each parameter in LayerMetadata.
            Assert.Equal(MetadataManager.Instance.Data.LayerMetadata.ParameterMetadatas.Count, blank.Parameters.Count);
            // The duplicate is a deep copy: editing it leaves the source as it was.
            P("TestPassNumber", copy.Parameters).Value = "2 - 3";
            // Editing both the copy's layer parameter and a parameter inside its process checks
            // that the copy shares neither list with the source.
            P("WeldingCurrent", G(copy.WeldingProcess, "ElectricalParameters")).Value = "100";
            Assert.Equal("1", P("TestPassNumber", first.Parameters).Value);
            Assert.Empty(P("WeldingCurrent", G(first.WeldingProcess, "ElectricalParameters")).Values);

            WpsDocumentLogic.RemoveLayer(doc, first, doc);
            Assert.Equal(new[] { copy, blank }, doc.JointData.Layers);
            Assert.Equal(4, rebuilds);
        }

        [Fact]
        public void ElectrodesAreAddedAndRemovedOnlyForProcess123()
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);
            Layer layer = doc.JointData.Layers[0];
            WpsDocumentLogic.SetWeldingProcessForLayer(layer, "123", doc);
            // Process 123 starts with exactly one electrode.
            Assert.Equal(1, Count(layer.WeldingProcess, "ElectricalParameters"));

            WpsDocumentLogic.AddNewElectrode(layer, doc);
            WpsDocumentLogic.AddNewElectrode(layer, doc);
            Assert.Equal(3, Count(layer.WeldingProcess, "ElectricalParameters"));
            // Only the third electrode gets a current, so finding no current in the remaining two
            // proves the last one was removed.
            P("WeldingCurrent", G(layer.WeldingProcess, "ElectricalParameters", 2)).Value = "400";

            // The last electrode goes first; with none left, removing does nothing.
            WpsDocumentLogic.RemoveLastElectrode(layer, doc);
            Assert.Equal(2, Count(layer.WeldingProcess, "ElectricalParameters"));
            Assert.All(ModelTreeHelper.GetAllParameterGroupsByName("ElectricalParameters", layer.WeldingProcess.ParameterGroups),
                g => Assert.Empty(P("WeldingCurrent", g.Parameters).Values));
            // Three more removals with two electrodes left: the third finds none and must not
            // throw.
            for (int i = 0; i < 3; i++) WpsDocumentLogic.RemoveLastElectrode(layer, doc);
            Assert.Equal(0, Count(layer.WeldingProcess, "ElectricalParameters"));

            // Other processes keep their one electrode.
            WpsDocumentLogic.SetWeldingProcessForLayer(layer, "135", doc);
            WpsDocumentLogic.AddNewElectrode(layer, doc);
            Assert.Equal(1, Count(layer.WeldingProcess, "ElectricalParameters"));
            WpsDocumentLogic.RemoveLastElectrode(layer, doc);
            Assert.Equal(1, Count(layer.WeldingProcess, "ElectricalParameters"));
        }

        /// <summary>The weaving type is edited in the layer's view model, as in the document page.</summary>
        [Theory]
        [InlineData("Weaving pass", "weaving Pass", true)]
        [InlineData("Weaving pass", "Stringer bead", false)]
        [InlineData("Weaving pass", "", false)]
        public void WeavingParametersFollowTheWeavingType(string first, string second, bool weaving)
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);
            Layer layer = doc.JointData.Layers[0];
            // The view model is used so that the change goes through ParameterVM, the path the
            // document page takes.
            var vm = new LayerVM(layer, doc.ThermalEfficiencySettings, doc);
            ParameterVM type = ModelTreeHelper.GetParameterVMForName("WeavingType", vm.ParameterVMs);

            // The first value always adds the weaving group; the second decides whether it stays.
            // "weaving Pass" is expected to keep it, so the match ignores case, while another type
            // or an empty text removes it.
            type.Value = first;
            type.Value = second;

            Assert.Equal(weaving ? 1 : 0, layer.ParameterGroups.Count(g => g.Metadata.Name == "WeavingParameters"));
            // The group view models must follow the model's groups after the add and the remove.
            Assert.Equal(layer.ParameterGroups.Count, vm.ParameterGroupVMs.Count);
        }

        /// <summary>
        /// Electrodes are separated by ";", their values by "|": current, voltage and travel speed,
        /// or for 111 current, voltage, runout length and burn-off time.
        /// </summary>
        [Theory]
        [InlineData("135", "180 - 220|22 - 26|30 - 40", "4.75 - 9.15")]
        [InlineData("123", "500 - 600|30 - 32|50 - 60;400|28|", "26.2 - 36.48")]
        [InlineData("123", "500 - 600|30 - 32|50 - 60;400||", null)]
        [InlineData("111", "100 - 110|20 - 22|200 - 220|60 - 66", "4.36 - 6.39")]
        [InlineData("135", "180 - 220|22 - 26|0", null)]
        [InlineData("311", "", null)]
        public void HeatInputFollowsTheFormulaOfTheProcess(string process, string electrodes, string expected)
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);
            Layer layer = doc.JointData.Layers[0];
            WpsDocumentLogic.SetWeldingProcessForLayer(layer, process, doc);
            WeldingProcess wp = layer.WeldingProcess;
            // Process 111 uses the ManualElectricalParameters group with four values; every other
            // process uses ElectricalParameters with three.
            bool manual = process == "111";
            string[] names = manual
                ? new[] { "WeldingCurrent", "WeldingVoltage", "RunoutLength", "BurnoffTime" }
                : new[] { "WeldingCurrent", "WeldingVoltage", "TravelSpeed" };
            // RemoveEmptyEntries turns "" (the 311 case) into no electrodes, so nothing is set and
            // HeatInput is expected to stay null.
            string[] electrodeValues = electrodes.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int e = 0; e < electrodeValues.Length; e++)
            {
                // The first electrode already exists, so one is added only for each further
                // electrode.
                if (e > 0) WpsDocumentLogic.AddNewElectrode(layer, doc);
                // Split keeps empty pieces, so "400|28|" writes an empty travel speed. The cases
                // expect a value when only the second electrode's travel speed is empty. They
                // expect null when its voltage is also empty, or when a travel speed is "0".
                string[] values = electrodeValues[e].Split('|');
                for (int i = 0; i < values.Length; i++)
                {
                    P(names[i], G(wp, manual ? "ManualElectricalParameters" : "ElectricalParameters", e)).Value = values[i];
                }
            }

            // The calculation reads the document's thermal efficiency settings; the result lands
            // in the process-level HeatInput parameter read next.
            wp.UpdateHeatInputCalculation(doc.ThermalEfficiencySettings);

            Assert.Equal(expected, P("HeatInput", wp.Parameters).Value);
        }

        /// <summary>
        /// The cases expect these outcomes: ranges are sorted ascending, and a single number gives
        /// two equal values shown once. PreflowTime keeps only the lower end. TestPassNumber yields
        /// ints, blank text clears the values and shows null, and FluxType keeps its text. Under
        /// de-DE, commas are read as decimals.
        /// </summary>
        [Theory]
        [InlineData("WeldingCurrent", "180 - 220", new object[] { 180.0, 220.0 }, "180 - 220", "")]
        [InlineData("WeldingCurrent", "8 - 3", new object[] { 3.0, 8.0 }, "3 - 8", "")]
        [InlineData("WeldingCurrent", "1,5 - 2,25", new object[] { 1.5, 2.25 }, "1,5 - 2,25", "de-DE")]
        [InlineData("WeldingCurrent", "7", new object[] { 7.0, 7.0 }, "7", "")]
        [InlineData("PreflowTime", "3 - 8", new object[] { 3.0 }, "3", "")]
        [InlineData("TestPassNumber", "4 - 2", new object[] { 2, 4 }, "2 - 4", "")]
        [InlineData("WeldingCurrent", "  ", new object[0], null, "")]
        [InlineData("FluxType", "Basic flux", new object[] { "Basic flux" }, "Basic flux", "")]
        public void ParameterTextBecomesValuesAndBack(string name, string text, object[] values, string shown, string culture)
        {
            // The culture is restored in finally so later tests in the collection keep the
            // fixture's invariant culture.
            CultureInfo before = Thread.CurrentThread.CurrentCulture;
            try
            {
                if (culture != "") Thread.CurrentThread.CurrentCulture = new CultureInfo(culture);
                Parameter parameter = NewParameter(name);
                // A stale 99.0 is added first to prove SetParameterValue replaces the values
                // rather than appending.
                parameter.Values.Add(99.0);

                ParameterValueUtil.SetParameterValue(parameter, text);

                Assert.Equal(values, parameter.Values);
                Assert.Equal(shown, ParameterValueUtil.GetParameterValue(parameter));
                // Writing the shown text back must give the same values, null included for the
                // blank case.
                ParameterValueUtil.SetParameterValue(parameter, shown);
                Assert.Equal(values, parameter.Values);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = before;
            }
        }

        /// <summary>
        /// A unit suffix ("12 A") and a decimal for the integer TestPassNumber must both throw
        /// FormatException.
        /// </summary>
        [Theory]
        [InlineData("WeldingCurrent", "12 A")]
        [InlineData("TestPassNumber", "2.5")]
        public void UnreadableTextIsRefusedAndTheValuesStay(string name, string text)
        {
            Parameter parameter = NewParameter(name);
            ParameterValueUtil.SetParameterValue(parameter, "1 - 2");
            // The values are copied to an array because parameter.Values is the list that a failed
            // write could change.
            object[] before = parameter.Values.ToArray();

            Assert.Throws<FormatException>(() => ParameterValueUtil.SetParameterValue(parameter, text));
            Assert.Equal(before, parameter.Values);
        }

        private static Parameter NewParameter(string name)
        {
            // Group parameter metadata is searched before layer metadata, and the first name match
            // wins; the parameter built belongs to no document.
            Metadata md = MetadataManager.Instance.Data;
            return ParameterGeneratorHelper.CreateNewParameterFromMetadata(md.ParameterGroupMetadatas.SelectMany(g => g.ParameterMetadatas)
                .Concat(md.LayerMetadata.ParameterMetadatas).First(m => m.Name == name));
        }
    }
}
