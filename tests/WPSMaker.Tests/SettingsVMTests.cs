/*
 * Tests that the settings view models write back into the document model and the user files. The
 * font size rows write their value into several named style groups, a thermal efficiency row
 * recomputes heat input only for the layers using that process, a template reset keeps the counter
 * set just before it, and licence activation stores nothing. Documents come from NewDocument, and
 * the template tests share the user folder. Being in the "Program" collection keeps xUnit from
 * running them in parallel with the other tests there.
 */
using System;
using System.IO;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Util;
using WPSMaker.ViewModel;
using Xunit;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.Tests
{
    /// <summary>
    /// Document settings, default settings and licence data. DocumentSettingsDialogVM needs a
    /// WpsDocumentVM, which cannot be loaded under Mono; the tests build its FontSettingsVM and
    /// thermal efficiency rows from the same parts it hands them.
    /// </summary>
    [Collection("Program")]
    public class SettingsVMTests : InstalledProgram
    {
        /// <summary>
        /// Takes the first value of the TextFontSize parameter in the named style group. The cast
        /// is an unboxing cast, so it works only if that value is stored as a double.
        /// </summary>
        private static double FontSize(WpsDocument document, string style)
        {
            var group = ModelTreeHelper.GetParameterGroupByName(style, document.StyleSettings.Styles);
            return (double)ModelTreeHelper.GetParameterForName("TextFontSize", group.Parameters).Values[0];
        }

        [Fact]
        public void FontSizeChangeWritesTheStyleParameters()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            var fonts = new FontSettingsVM(document.DocumentSettings.Styling, new StyleSettingsVM(document.StyleSettings, document), document);
            // The first assert checks that the row shows the model's current table content size
            // before anything is written.
            var tableContent = fonts.DefaultFontSizes[1];
            Assert.Equal(FontSize(document, "TableContent"), tableContent.FontSize);

            // Setting one row updates three style groups and marks the document dirty.
            tableContent.FontSize = 13;
            Assert.Equal(new[] { 13.0, 13.0, 13.0 }, new[] { "TableContent", "NestedTableContent", "LeftAlignedTableContent" }.Select(s => FontSize(document, s)));
            Assert.True(document.IsDirty);

            // Row 0 writes TableHeader and TableDescription, and row 2 writes Value and
            // Designation. A dimensioning row writes no style group, only
            // Styling.DimensioningFontSize.
            fonts.DefaultFontSizes[0].FontSize = 11;
            fonts.DefaultFontSizes[2].FontSize = 9;
            fonts.DimensioningFontSizes[0].FontSize = 6;
            Assert.Equal(new[] { 11.0, 11.0, 9.0, 9.0 }, new[] { "TableHeader", "TableDescription", "Value", "Designation" }.Select(s => FontSize(document, s)));
            Assert.Equal(6, document.DocumentSettings.Styling.DimensioningFontSize);
        }

        [Fact]
        public void ThermalEfficiencyChangeRecomputesTheHeatInputOfTheLayersUsingThatProcess()
        {
            Func<int> rebuilds;
            var document = NewDocument(out rebuilds);
            // Adds a layer so that indices 0 and 1 both exist, and each layer can be given its own
            // process.
            WpsDocumentLogic.AddNewLayer(document, document, null);
            var layerVMs = document.JointData.Layers.Select(l => new LayerVM(l, document.ThermalEfficiencySettings, document)).ToList();
            // The two layers use different processes, so a change to one efficiency must reach
            // only one of them.
            WpsDocumentLogic.SetWeldingProcessForLayer(layerVMs[0].Layer, "135", document);
            WpsDocumentLogic.SetWeldingProcessForLayer(layerVMs[1].Layer, "141", document);
            // The heat input view models are taken once here and read again later, so the asserts
            // below see any recomputation.
            var heatInputs = layerVMs.Select(l => ModelTreeHelper.GetParameterVMForName("HeatInput", l.WeldingProcessVM.ParameterVMs)).ToList();
            foreach (var layerVM in layerVMs)
            {
                // Both layers get the same 200, 30 and 40 inputs, so any later difference between
                // them comes only from the thermal efficiency.
                var electrical = ModelTreeHelper.GetParameterGroupVMByName("ElectricalParameters", layerVM.WeldingProcessVM.ParameterGroupVMs).ParameterVMs;
                ModelTreeHelper.GetParameterVMForName("WeldingCurrent", electrical).Value = "200";
                ModelTreeHelper.GetParameterVMForName("WeldingVoltage", electrical).Value = "30";
                ModelTreeHelper.GetParameterVMForName("TravelSpeed", electrical).Value = "40";
            }
            // Keeps the heat input of the 141 layer so the test can show it is unchanged after 135
            // is edited.
            string tig = heatInputs[1].Value;
            Assert.NotNull(tig);

            // Each row is given all layer view models, which lets an efficiency edit reach the
            // layers that use it.
            var rows = new ThermalEfficiencySettingsVM(document.ThermalEfficiencySettings, document).ParameterVMs
                .Select(p => new WeldingProcessAndThermalEfficiencyVM(p, layerVMs)).ToList();
            rows.Single(r => r.ThermalEfficiencyVM.Name == "135").ThermalEfficiencyVM.Value = "0.5";

            // Only layer 0 uses 135, so only its heat input changes. The new efficiency is also
            // stored in the model as the double 0.5.
            Assert.Equal("4.5 - 4.5", heatInputs[0].Value);
            Assert.Equal(tig, heatInputs[1].Value);
            Assert.Equal(0.5, ModelTreeHelper.GetParameterForName("135", document.ThermalEfficiencySettings.ThermalEfficiencies).Values[0]);
        }

        /// <summary>
        /// The default settings dialog is made with the WpsMakerSettingsVM of the main window, which
        /// cannot be loaded under Mono and is not used in the dialog's settings.
        /// </summary>
        [Fact]
        public void ResetTemplateWritesAFreshTemplateAndKeepsTheNextNumber()
        {
            var template = WpsDocumentLogic.CreateFromTemplate();
            WpsDocumentLogic.AddNewLayer(template, template, null);
            // Saving a two-layer template to the user path makes the reset visible, because a
            // fresh template gives one layer.
            WpsDocumentLogic.Save(template, ResourceValues.DocumentTemplates.USER_FILE_PATH);
            Assert.Equal(2, WpsDocumentLogic.CreateFromTemplate().JointData.Layers.Count);

            var defaults = new DefaultSettingsDialogVM(null).DefaultDocumentSettingsVM;
            // The counter is set before the reset, and the reset must keep it: the next document's
            // WPSNumber is "7".
            defaults.DocumentIdCounter = 7;
            defaults.ResetDocumentTemplateCmd.Execute(null);

            Assert.True(File.Exists(Path.Combine(UserFolder, "default.wpsx")));
            var document = WpsDocumentLogic.CreateFromTemplate();
            Assert.Single(document.JointData.Layers);
            Assert.Equal("7", Number(document));
        }

        /// <summary>
        /// Returns the WPSNumber parameter's Value text from the head data.
        /// </summary>
        private static string Number(WpsDocument document)
        {
            return ModelTreeHelper.GetParameterForName("WPSNumber", document.HeadData.Parameters).Value;
        }

        [Fact]
        public void LicenceActivationIsRefusedAndNothingIsStored()
        {
            // Tries both online and manual activation. Each attempt must report the same message,
            // and a new dialog must show empty keys, proving nothing was saved.
            var vm = new LicenceDataDialogVM();
            vm.LicenseKey = "ABCD-1234";
            vm.ActivateLicenceCmd.Execute(null);
            Assert.Contains("The licence server client is not available in this build.", vm.ResultText);
            Assert.Equal("", vm.ComputerKey);

            vm.IsManualActivation = true;
            vm.ComputerKey = "KEY-5678";
            vm.ActivateLicenceCmd.Execute(null);
            Assert.Contains("The licence server client is not available in this build.", vm.ResultText);

            var reopened = new LicenceDataDialogVM();
            Assert.Equal("", reopened.LicenseKey);
            Assert.Equal("", reopened.ComputerKey);
        }
    }
}
