/*
 * Tests creating, saving, loading and upgrading WPS documents through WpsDocumentLogic. A document
 * is built in memory, saved to a temporary .wpsx package and loaded back, so that its values, logo
 * bitmap and joint drawings can be compared. The upgrade test edits the package's document.xml
 * before loading, to make it look like a file of an older version. Number format and counter live
 * in shared singletons, so each test sets the values it relies on.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.Util;
using WW.Cad.IO;
using Xunit;
using static WPSMaker.Tests.ProgramFixture;
using DocumentTemplates = WPSCommon.Util.ResourceValues.DocumentTemplates;

namespace WPSMaker.Tests
{
    [Collection("Program")]
    public class DocumentTests
    {
        /// <summary>
        /// The XML namespace of the elements in document.xml, used when the upgrade test edits the
        /// saved XML.
        /// </summary>
        private static readonly XNamespace Wpsx = "http://www.pelletia.de/wps-maker/wpsx";

        /// <summary>A new document whose one layer is welded with 135, its heat input computable.</summary>
        private static WpsDocument NewDocumentWith135()
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);
            WpsDocumentLogic.SetWeldingProcessForLayer(doc.JointData.Layers[0], "135", doc);
            // Current, voltage and travel speed are written as text ranges. The load test expects
            // them back as numbers, and the upgrade test expects a heat input computed from them.
            List<Parameter> electrical = G(doc.JointData.Layers[0].WeldingProcess, "ElectricalParameters");
            P("WeldingCurrent", electrical).Value = "180 - 220";
            P("WeldingVoltage", electrical).Value = "22 - 26";
            P("TravelSpeed", electrical).Value = "30 - 40";
            return doc;
        }

        [Fact]
        public void NewDocumentHasEverySectionAndANumberFromTheUsersFormat()
        {
            UserSettings settings = UserSettingsManager.Instance.Data;
            settings.DocumentIdFormat = "WPS-%y/%n";
            // With format WPS-%y/%n and counter 7, a new document is expected to be numbered
            // WPS-<current year>/7, and creating it moves the counter to 8.
            settings.DocumentIdCounter = 7;
            Metadata md = MetadataManager.Instance.Data;

            WpsDocument doc = WpsDocumentLogic.CreateNew(addNewLayer: true);

            // Every section holds one parameter per metadata entry, in metadata order.
            foreach (var section in new[]
            {
                Tuple.Create(md.HeadDataMetadata.ParameterMetadatas, doc.HeadData.Parameters),
                Tuple.Create(md.WeldDataMetadata.ParameterMetadatas, doc.WeldData.Parameters),
                Tuple.Create(md.FootDataMetadata.ParameterMetadatas, doc.FootData.Parameters),
                Tuple.Create(md.HeatTreatmentMetadata.ParameterMetadatas, doc.HeatTreatmentData.Parameters),
                Tuple.Create(md.ThermalEfficiencyMetadata.ParameterMetadatas, doc.ThermalEfficiencySettings.ThermalEfficiencies),
                Tuple.Create(md.LayerMetadata.ParameterMetadatas, Assert.Single(doc.JointData.Layers).Parameters),
            })
            {
                // Item1 is the metadata list and Item2 the document's parameters; their IDs must
                // match one to one and in the same order.
                Assert.Equal(section.Item1.Select(m => m.ID), section.Item2.Select(p => p.ID));
            }
            Assert.Equal(md.StyleDataMetadata.ParameterGroupMetadatas.Select(m => m.ID), doc.StyleSettings.Styles.Select(p => p.ID));
            Assert.Null(doc.JointData.Layers[0].WeldingProcess);
            // A new document starts at revision 1, and its created date is today.
            Assert.Equal(new object[] { 1 }, P("Revision", doc.HeadData.Parameters).Values);
            Assert.Equal("WPS-" + DateTime.Now.Year + "/7", P("WPSNumber", doc.HeadData.Parameters).Value);
            Assert.Equal(8, settings.DocumentIdCounter);
            Assert.Equal(DateTime.Today, ((DateTime)Assert.Single(P("FooterCreatedDate", doc.FootData.Parameters).Values)).Date);
            Assert.Equal(WpsDocument.VERSION_STRING, doc.Version);
        }

        [Fact]
        public void SavedDocumentLoadsBackWithValuesLogoJointDesignAndExternalDxf()
        {
            WpsDocument doc = NewDocumentWith135();
            P("Designation", doc.HeadData.Parameters).Value = "Tank seam";
            // A small bitmap with one red pixel shows after loading whether its size and pixel
            // colours survived the save.
            doc.HeadData.LogoBitmap = new Bitmap(4, 3);
            doc.HeadData.LogoBitmap.SetPixel(1, 2, Color.Red);
            JointDrawing drawing = doc.JointData.JointDrawing;
            var design = new ButtWeldDesign { Gap = 1.5 };
            // Component 1 is a Y and component 2 a U, so loading must keep the type of each side;
            // the Y is expected back with thickness 40.
            design.SetDefaultComponent(ComponentType.Y, 1);
            design.SetDefaultComponent(ComponentType.U, 2);
            drawing.Design = design;
            // Builds the joint design DXF now, so its entity count can be compared with the one
            // rebuilt after loading.
            drawing.UpdateDrawingDxf();
            using (var files = new Installed())
            {
                string dxf = files.Keep(TempFile(".dxf")), path = files.Keep(TempFile(".wpsx"));
                // The weld build-up drawing comes from a DXF file, as its dialog imports one.
                DxfWriter.Write(dxf, design.GetDxf(false));
                drawing.DrawingWBDxf = CadReader.Read(dxf);
                drawing.IsExternalWBDxf = true;

                WpsDocumentLogic.Save(doc, path);
                WpsDocument back = WpsDocumentLogic.Load(path);

                Assert.Equal("Tank seam", P("Designation", back.HeadData.Parameters).Value);
                WeldingProcess wp = Assert.Single(back.JointData.Layers).WeldingProcess;
                Assert.Equal("135", wp.Metadata.Number);
                // The text range 180 - 220 comes back as two double values.
                Assert.Equal(new object[] { 180.0, 220.0 }, P("WeldingCurrent", G(wp, "ElectricalParameters")).Values);
                Assert.Equal(new Size(4, 3), back.HeadData.LogoBitmap.Size);
                Assert.Equal(Color.Red.ToArgb(), back.HeadData.LogoBitmap.GetPixel(1, 2).ToArgb());
                JointDrawing backDrawing = back.JointData.JointDrawing;
                var backDesign = Assert.IsType<ButtWeldDesign>(backDrawing.Design);
                Assert.Equal(1.5, backDesign.Gap);
                Assert.Equal(40, Assert.IsType<YComponent>(backDesign.Component1).Thickness);
                Assert.IsType<UComponent>(backDesign.Component2);
                // The joint design drawing is made again from the design; the external one stays as read.
                backDrawing.UpdateDrawingDxf();
                // The loaded design must rebuild the same number of entities as the original one.
                Assert.Equal(drawing.DrawingJDDxf.Entities.Count, backDrawing.DrawingJDDxf.Entities.Count);
                Assert.True(backDrawing.IsExternalWBDxf);
                // Blocks are compared by name and entity count, in order.
                Assert.Equal(drawing.DrawingWBDxf.Blocks.Select(b => b.Name + b.Entities.Count), backDrawing.DrawingWBDxf.Blocks.Select(b => b.Name + b.Entities.Count));
            }
        }

        [Fact]
        public void DocumentOfANewerVersionIsRefused()
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew();
            // A document claiming version 2.3.0 is expected to make Load throw instead of
            // returning a document.
            doc.Version = "2.3.0";
            using (var files = new Installed())
            {
                string path = files.Keep(TempFile(".wpsx"));
                WpsDocumentLogic.Save(doc, path);
                Assert.Throws<IncompatibleWpsDocumentVersionException>(() => WpsDocumentLogic.Load(path));
            }
        }

        /// <summary>
        /// Made from a saved document: before 2.1.0 a process had no HeatInput, before 2.2.0
        /// OutsideDiameter held a min and a max.
        /// </summary>
        [Theory]
        [InlineData("2.0.0", new[] { 10.0, 20.5 }, "10 - 20.5", true)]
        [InlineData("2.1.0", new[] { 10.0 }, null, false)]
        public void OlderDocumentIsUpgraded(string version, double[] outsideDiameter, string expectedDiameter, bool withoutHeatInput)
        {
            // IDs of process 135's HeatInput parameter and of OutsideDiameter, used to find their
            // elements in the saved XML.
            string heatInputID = MetadataManager.Instance.Data.WeldingProcessMetadatas.Single(m => m.Number == "135")
                .ParameterMetadatas.Single(m => m.Name == "HeatInput").ID.ToString();
            string diameterID = MetadataManager.Instance.Data.WeldDataMetadata.ParameterMetadatas.Single(m => m.Name == "OutsideDiameter").ID.ToString();
            using (var files = new Installed())
            {
                string path = files.Keep(TempFile(".wpsx"));
                WpsDocumentLogic.Save(NewDocumentWith135(), path);
                // The saved .wpsx is an OPC package, and opening it for reading and writing lets
                // the test change its document.xml part in place.
                using (Package package = Package.Open(path, FileMode.Open, FileAccess.ReadWrite))
                {
                    PackagePart part = package.GetPart(new Uri("/content/document.xml", UriKind.Relative));
                    XDocument xml;
                    using (Stream s = part.GetStream(FileMode.Open, FileAccess.Read)) xml = XDocument.Load(s);
                    xml.Root.SetAttributeValue("Version", version);
                    XElement diameter = xml.Root.Element(Wpsx + "WeldData").Descendants().Single(e => (string)e.Attribute("ID") == diameterID);
                    // Replaces the diameter's content with a unit element MM and one double
                    // element per test value.
                    diameter.ReplaceNodes(new XElement(Wpsx + "Unit", "MM"), outsideDiameter.Select(v => new XElement(Wpsx + "double", XmlConvert.ToString(v))));
                    if (withoutHeatInput)
                    {
                        // Removes every HeatInput parameter under the joint data, so the loader
                        // has to add it back.
                        xml.Root.Element(Wpsx + "JointData").Descendants(Wpsx + "Parameter").Where(e => (string)e.Attribute("ID") == heatInputID).Remove();
                    }
                    // FileMode.Create empties the part before the XML is written, so no bytes of
                    // the old content remain after the new XML.
                    using (Stream s = part.GetStream(FileMode.Create, FileAccess.Write)) xml.Save(s);
                }

                WpsDocument doc = WpsDocumentLogic.Load(path);

                Assert.Equal("2.2.0", doc.Version);
                Parameter od = P("OutsideDiameter", doc.WeldData.Parameters);
                // The old min 10 and max 20.5 become the one text value 10 - 20.5 and the unit is
                // dropped, while a single old value leaves no value at all.
                Assert.Equal(expectedDiameter == null ? new object[0] : new object[] { expectedDiameter }, od.Values);
                Assert.Null(od.Unit);
                // Added and computed only by the upgrade from 2.0.0; a 2.1.0 document keeps its own.
                Parameter heatInput = Assert.Single(doc.JointData.Layers[0].WeldingProcess.Parameters, p => p.NativeName == "HeatInput");
                // The expected 4.75 - 9.15 follows from the current, voltage and travel speed
                // ranges set by NewDocumentWith135.
                Assert.Equal(withoutHeatInput ? "4.75 - 9.15" : null, heatInput.Value);
            }
        }

        [Fact]
        public void NewDocumentFromTemplateGetsTodaysDatesAndANewNumber()
        {
            WpsDocument template = WpsDocumentLogic.CreateNew(addNewLayer: true);
            P("Designation", template.HeadData.Parameters).Value = "From template";
            // The footer holds exactly three date parameters, and each gets an old date so the
            // test can see it reset.
            Parameter[] dates = template.FootData.Parameters.Where(p => p.Metadata.Type == ParameterType.DATE).ToArray();
            Assert.Equal(3, dates.Length);
            foreach (Parameter date in dates)
            {
                date.Values = new List<object> { new DateTime(2001, 1, 1) };
            }
            UserSettingsManager.Instance.Data.DocumentIdFormat = "T-%n";
            using (var installed = new Installed())
            {
                WpsDocumentLogic.Save(template, installed.Keep(DocumentTemplates.USER_FILE_PATH));
                // The counter is set after CreateNew and Save, so the expected number T-41 does
                // not depend on what those calls did to it.
                UserSettingsManager.Instance.Data.DocumentIdCounter = 41;

                // The new document is expected to come from the file saved at the user template
                // path. It keeps the template's values, is numbered from format T-%n with counter
                // 41, and has every date set to today.
                WpsDocument doc = WpsDocumentLogic.CreateFromTemplate();

                Assert.Equal("From template", P("Designation", doc.HeadData.Parameters).Value);
                Assert.Equal("T-41", P("WPSNumber", doc.HeadData.Parameters).Value);
                Assert.All(doc.FootData.Parameters.Where(p => p.Metadata.Type == ParameterType.DATE),
                    p => Assert.Equal(DateTime.Today, ((DateTime)Assert.Single(p.Values)).Date));
            }
        }
    }
}
