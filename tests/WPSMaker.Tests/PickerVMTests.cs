/*
 * Exercises the base metal, filler metal and gas picker view models on the shipped catalogue. Each
 * picker opens on a parameter view model of a document whose single layer runs process 135. Each
 * test checks the group tree and how filter text narrows it. It then selects a node, checks how
 * the chosen options build ResultText, and runs TerminateCmd. TerminateCmd writes the text, and
 * for filler metals the brand and maker, into the document's parameters.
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
    /// The base metal, filler metal and gas pickers on the shipped catalogue, made as their dialogs
    /// make them; closing a dialog runs TerminateCmd (Window_Closed).
    /// </summary>
    [Collection("Program")]
    public class PickerVMTests : InstalledProgram
    {
        private readonly WpsDocument document;
        /// <summary>
        /// The process view model of the 135 layer; the filler metal and shielding gas dialogs read
        /// and write its parameter view models.
        /// </summary>
        private readonly WeldingProcessVM mag;

        public PickerVMTests()
        {
            Func<int> rebuilds;
            document = NewDocument(out rebuilds);
            var layer = document.JointData.Layers[0];
            WpsDocumentLogic.SetWeldingProcessForLayer(layer, "135", document);
            mag = new LayerVM(layer, document.ThermalEfficiencySettings, document).WeldingProcessVM;
            // Dirtiness is reset after the setup so the later IsDirty check sees only what
            // TerminateCmd wrote.
            document.ResetDirty();
        }

        /// <summary>
        /// Only visible children are listed, so after a filter the names show what it kept.
        /// </summary>
        private static string[] Names<T>(TreeNodeVM<T> node)
        {
            return node.FilteredChildren.Select(c => c.TreeData.NodeName).ToArray();
        }

        private ParameterVM InProcess(string group, string name)
        {
            return ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName(group, name, mag.ParameterGroupVMs);
        }

        private BaseMetalDialogVM BaseMetalDialog()
        {
            // BaseMetal1 is taken from a WeldDataVM over the document's weld data, so the dialog
            // writes into document.WeldData.
            var baseMetal = ModelTreeHelper.GetParameterVMForName("BaseMetal1", new WeldDataVM(document.WeldData, document).ParameterVMs);
            return new BaseMetalDialogVM(baseMetal, document.DocumentSettings.BaseMetalDialog);
        }

        private GasDialogVM ShieldingGasDialog()
        {
            // The shielding gas dialog gets the process number as an int and false; the purging
            // dialog below gets -1 and true.
            return new GasDialogVM(InProcess("ShieldingGas", "ShieldingGas"), document.DocumentSettings.GasDialog, int.Parse(mag.Number), false);
        }

        [Fact]
        public void BaseMetalPickerGroupsFiltersAndWritesTheChosenColumns()
        {
            var vm = BaseMetalDialog();
            var root = vm.BaseMetalsHierarchy;
            Assert.Equal(new[] { "1", "8" }, Names(root));
            var group1 = root.FilteredChildren[0];
            Assert.Equal("Steels with a specified minimum yield strength ReH <= 460 N/mm2", group1.TreeData.Description);
            Assert.Equal(new[] { "1.1", "1.2" }, Names(group1));
            Assert.Equal(new[] { "S235JR", "S355J2" }, group1.FilteredMatchingItems.Select(m => m.Name));

            // The filter ignores case ("s355" finds S355J2) and also matches the reference text:
            // "EN 10088" leaves only group 8.
            vm.FilterText = "s355";
            Assert.Equal(new[] { "1" }, Names(root));
            Assert.Equal(new[] { "1.2" }, Names(group1));
            Assert.Equal(new[] { "S355J2" }, root.FilteredMatchingItems.Select(m => m.Name));
            vm.FilterText = "EN 10088";
            Assert.Equal(new[] { "8" }, Names(root));
            vm.DeleteFilterCmd.Execute(null);
            // Clearing the filter brings all three base metals back.
            Assert.Equal(3, root.FilteredMatchingItems.Count);

            group1.FilteredChildren[1].IsSelected = true;
            Assert.Equal("S355J2", vm.SelectedItemListView.Name);
            // The text joins group, reference, name and number. Turning UseReference off drops the
            // reference and stores the choice in the document's dialog settings.
            Assert.Equal("1.2 EN 10025-2 S355J2 1.0577", vm.ResultText);
            vm.UseReference = false;
            Assert.Equal("1.2 S355J2 1.0577", vm.ResultText);
            Assert.False(document.DocumentSettings.BaseMetalDialog.UseReference);

            vm.TerminateCmd.Execute(null);
            Assert.Equal("1.2 S355J2 1.0577", ModelTreeHelper.GetParameterForName("BaseMetal1", document.WeldData.Parameters).Value);
            // TerminateCmd writes the text into BaseMetal1 and marks the document dirty.
            Assert.True(document.IsDirty);
        }

        [Fact]
        public void FillerMetalPickerFillsBrandAndMakerOnlyForAnUneditedChoice()
        {
            var fillerMetal = InProcess("FillerMetal", "FillerMetal");
            var vm = new FillerMetalDialogVM(fillerMetal, mag, document.DocumentSettings.FillerMetalDialog);
            var root = vm.FillerMetalsHierarchy;
            // The tree has makers at the top and brand nodes below them.
            Assert.Equal(new[] { "Sample Wire Works", "Sample Rod Works" }, Names(root));
            Assert.Equal(new[] { "SW 2", "SW 308" }, Names(root.FilteredChildren[0]));

            vm.FilterText = "308";
            Assert.Equal(new[] { "Sample Wire Works" }, Names(root));
            Assert.Equal(new[] { "SW 308" }, Names(root.FilteredChildren[0]));

            root.FilteredChildren[0].FilteredChildren[0].IsSelected = true;
            Assert.Equal("ISO 14343-A G 19 9 L 1.4316", vm.ResultText);
            // UseNumber off drops the trailing material number from the written designation.
            vm.UseNumber = false;
            vm.TerminateCmd.Execute(null);
            Assert.Equal("ISO 14343-A G 19 9 L", fillerMetal.Value);
            Assert.Equal("SW 308", InProcess("FillerMetal", "Brandname").Value);
            Assert.Equal("Sample Wire Works", InProcess("FillerMetal", "Manufacturer").Value);

            // A text edited by hand no longer names the chosen metal.
            vm = new FillerMetalDialogVM(fillerMetal, mag, document.DocumentSettings.FillerMetalDialog);
            vm.FillerMetalsHierarchy.FilteredChildren[1].IsSelected = true;
            Assert.Equal("ISO 2560-A E 38 2 RB 12", vm.ResultText);
            // Once ResultText is typed over, TerminateCmd writes that text and clears brand and
            // maker to null.
            vm.ResultText = "my own wire";
            vm.TerminateCmd.Execute(null);
            Assert.Equal("my own wire", fillerMetal.Value);
            Assert.Null(InProcess("FillerMetal", "Brandname").Value);
            Assert.Null(InProcess("FillerMetal", "Manufacturer").Value);
        }

        [Fact]
        public void FillerMetalPickerClosedWithoutAChoiceLeavesTheValuesAlone()
        {
            var fillerMetal = InProcess("FillerMetal", "FillerMetal");
            fillerMetal.Value = "ISO 14343-A G 22 9 3 N L 1.4462";
            InProcess("FillerMetal", "Brandname").Value = "NW 2209";
            InProcess("FillerMetal", "Manufacturer").Value = "Nordweld";

            // With nothing selected, closing must keep the hand-entered designation, brand and
            // maker.
            new FillerMetalDialogVM(fillerMetal, mag, document.DocumentSettings.FillerMetalDialog).TerminateCmd.Execute(null);

            Assert.Equal("ISO 14343-A G 22 9 3 N L 1.4462", fillerMetal.Value);
            Assert.Equal("NW 2209", InProcess("FillerMetal", "Brandname").Value);
            Assert.Equal("Nordweld", InProcess("FillerMetal", "Manufacturer").Value);
        }

        [Fact]
        public void GasPickerOffersTheGroupsOfTheProcessOrThePurgingGases()
        {
            var vm = ShieldingGasDialog();
            var root = vm.GasesHierarchy;
            // Process 135 offers groups C1 and M21; a group's description lists its composition
            // figures.
            Assert.Equal(new[] { "C1", "M21" }, Names(root));
            Assert.Equal("18, 82", root.FilteredChildren[1].TreeData.Description);
            Assert.Equal(new[] { "Sample Gas Supply" }, Names(root.FilteredChildren[1]));

            // A group without a gas gives its symbol.
            root.FilteredChildren[0].IsSelected = true;
            // With only a group selected, ResultText is the group symbol.
            Assert.Equal("C1", vm.ResultText);
            root.FilteredChildren[1].FilteredChildren[0].IsSelected = true;
            Assert.Equal("Sample Gas Supply Mix 18 ISO 14175 M21 Argon + 18 % CO2", vm.ResultText);
            // With manufacturer and designation off, only "Mix 18 ISO 14175 M21" is written.
            vm.UseManufacturer = false;
            vm.UseDesignation = false;
            vm.TerminateCmd.Execute(null);
            Assert.Equal("Mix 18 ISO 14175 M21", InProcess("ShieldingGas", "ShieldingGas").Value);

            // Opened with -1 and true, the dialog offers the purging groups I1 and N2, and its
            // filter matches trade names regardless of case.
            var purging = new GasDialogVM(InProcess("PurgingGas", "PurgingGas"), document.DocumentSettings.GasDialog, -1, true);
            Assert.Equal(new[] { "I1", "N2" }, Names(purging.GasesHierarchy));
            purging.FilterText = "nitrogen";
            Assert.Equal(new[] { "N2" }, Names(purging.GasesHierarchy));
            Assert.Equal(new[] { "Nitrogen 5.0" }, purging.GasesHierarchy.FilteredMatchingItems.Select(g => g.TradeName));
        }
    }
}
