/*
 * Builds a document in the version 1.0 layout in code, saves it to a temporary .wps file and
 * imports it through WpsImport_V_1_0. The import log is collected in a memory stream. The test
 * then checks the head, weld, remark and heat treatment data, both layers with their processes,
 * groups and electrical values, and the log lines for fields that could not be taken over. It also
 * checks the joint drawing: design, components, rotation and the weld build-up bitmap.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Logic;
using Xunit;
using static WPSMaker.Tests.ProgramFixture;

namespace WPSMaker.Tests
{
    [Collection("Program")]
    public class ImportTests
    {
        /// <summary>Elements from "name=value" pairs separated by ";".</summary>
        private static XElement[] Elements(string pairs)
        {
            // Splits on every ";" and then on "=". A value may be empty ("Name=" gives an empty
            // element) but must not contain ";" or "=". Text after a second "=" is dropped, and a
            // pair without "=" throws.
            return pairs.Split(';').Select(p => p.Split('=')).Select(kv => new XElement(kv[0], kv[1])).ToArray();
        }

        /// <summary>Each value of a layer sits alone in its own "LageN" element.</summary>
        private static XElement[] Layer(int number, string pairs)
        {
            // Layer(2, "A=1;B=2") yields two sibling Lage2 elements, one holding A and one holding
            // B, rather than one Lage2 with both children.
            return Elements(pairs).Select(e => new XElement("Lage" + number, e)).ToArray();
        }

        /// <summary>
        /// A version 1.0 document: head and weld data, remark, seam parameters (all of which the
        /// VB drawing part reads too), one bead, a 135 layer, a 111 layer and the heat treatment.
        /// The revision is not a number.
        /// </summary>
        private static XElement OldDocument()
        {
            return new XElement("WPS",
                new XElement("WPS_Document_Version", "Version 1.0"),
                new XElement("Kopfdaten", Elements("Bezeichnung=Old seam;WPS_Nummer=W-17;Revision=second")),
                new XElement("Stammdaten", Elements("Ort=Hall 3;WPAR-Nr=P-9;Schweisserqualifikation=ISO 9606-1;Kunde=Works;" +
                    "Auftragsnummer=A-1;Zeichnungsnummer=Z-2;Teilenummer=T-3;Pruefer=QA;Schweissprozess=135/111;Vorbereitung=Ground;" +
                    "Bearbeitung_Wurzel=Gouged;Grundwerkstoff_1=S235JR;Grundwerkstoff_2=S355J2;Blechdicke=12;Aussendurchmesser=;Schweissposition=PA,PB")),
                new XElement("Bemerkung", "Checked"),
                new XElement("Nahtparameter", Elements("Blechdicke_links=12;Blechdicke_rechts=10;Spalt=2;Steg=1.5;Nahtueberhoehung=0;" +
                    "Wurzeldurchhang=0;Nahtmitte_links=6;Nahtmitte_rechts=5;Winkel_oben_links=30;Winkel_unten_links=0;Winkel_oben_rechts=20;" +
                    "Winkel_unten_rechts=0;Radius_oben_links=0;Radius_unten_links=0;Radius_oben_rechts=4;Radius_unten_rechts=0;Nahtbreite_oben=0;" +
                    "Nahtbreite_unten=0;dy_Mass=0;Rotation=90;Zoom=8;Steg_rechts=1;Nahtlaenge=100;Spezifisches_Gewicht=7.85;x0=0;y0=0;" +
                    "Nahtart1=Y;Nahtart2=U;Kehlnaht_Winkel=90;Ausrichtung=0;dxmass=0;I_Art=0;dx_1=0;dx_2=0;Badsicherung=0;a_Mass_links=3;" +
                    "a_Mass_rechts=3;Nahtart=Stumpfnaht")),
                new XElement("Nahtaufbau", Elements("Raupennummer=2;Raupe1=0,0;Raupe2=180,160;Raupe3=200,150;Raupe4=220,160;" +
                    "Raupe5=0,0;Raupe6=0,0;Raupe7=0,0;Raupenbezeichnung1=1")),
                new XElement("Lagenanzahl", "2"),
                new XElement("Parameterliste",
                    Layer(1, "Prozess=135 MAG;Raupe_von=1;Raupe_bis=;Neue_Lage=Root pass;Pendeln=Weaving pass;Stromart=DC+ reverse;" +
                        "Strom=180 - 220;Spannung=22 - 26;Geschwindigkeit=30 - 40;Drahtvorschub=800;Schweisszusatz_Durchmesser=1.2;" +
                        "Schweisszusatz_Typ=G 42 4 M21 3Si1;Schweisszusatz_Marke=SW 2;Schweisszusatz_Hersteller=Sample Wire Works;" +
                        "Schutzgas=M21;Schutzgas_Ar=82;Schutzgas_CO2=18;Schutzgas_O2=;Schutzgas_H2=;Schutzgas_N2=;Schutzgas_He=;" +
                        "Schutzgas_Menge=12 - 15;Schutzgas_Vor=1;Schutzgas_Nach=2;Formiergas_Ja=0;Impulszusatzparameter_1=p1;" +
                        "Impulszusatzparameter_2=p2;Impulszusatzparameter_3=p3;Impulszusatzparameter_4=p4;Werkstoffuebergang=Spray arc;" +
                        "Duesendurchmesser_MIG=16;Kontaktrohrabstand_UP=15"),
                    Layer(2, "Prozess=111;Raupe_von=2;Raupe_bis=4;Neue_Lage=Fill pass;Pendeln=Stringer bead;Stromart=DC-;Strom=90 - 110;" +
                        "Spannung=21 - 23;Geschwindigkeit=10;Drahtvorschub=;Schweisszusatz_Durchmesser=3.2;Schweisszusatz_Typ=E 38 2 RB 12;" +
                        "Schweisszusatz_Marke=SR 1;Schweisszusatz_Hersteller=Sample Rod Works;Trockenzeit=2;Trockentemperatur=350;Formiergas_Ja=0"),
                    new XElement("Waermebehandlung", Elements("Vorwaerm=100;Zwischenlage=250;Verfahren=Annealing;Art_Waermebehandlung=Furnace;" +
                        "Aufheizrate=50;Einheit_Aufheizrate=K/h;Haltetemperatur=600;Haltezeit=2;Einheit_Haltezeit=h;Art_Abkuehlung=Air;" +
                        "Abkuehlrate=30;Einheit_Abkuehlrate=K/h"))));
        }

        [Fact]
        public void OldDocumentIsImported()
        {
            using (var files = new Installed())
            {
                string path = files.Keep(TempFile(".wps"));
                OldDocument().Save(path);
                var log = new MemoryStream();

                // The importer writes its complaints to the stream, and the asserts below search
                // that text.
                WpsDocument doc = WpsImport_V_1_0.Instance.Import(path, log);

                string logText = Encoding.UTF8.GetString(log.ToArray());
                Assert.Equal("Old seam", P("Designation", doc.HeadData.Parameters).Value);
                Assert.Equal("W-17", P("WPSNumber", doc.HeadData.Parameters).Value);
                // The revision fails, is logged and keeps its default.
                Assert.Contains("Head Data, Field \"Revision\"", logText);
                Assert.Equal(new object[] { 1 }, P("Revision", doc.HeadData.Parameters).Values);
                // The place (Ort) lands in the first custom text field of the weld data. The
                // preheat temperature from the heat treatment block ends up in the weld data too.
                Assert.Equal("Hall 3", P("CustomTextField1", doc.WeldData.Parameters).Value);
                Assert.Equal("100", P("PreheatTemperature", doc.WeldData.Parameters).Value);
                Assert.Equal("Checked", doc.JointData.Remark.RichXAMLText);
                // Counts as filled when empty fields are hidden.
                Assert.Equal(7, doc.JointData.Remark.RichTextLength);
                Assert.Equal(new object[] { 600.0 }, P("HoldTemperature", doc.HeatTreatmentData.Parameters).Values);
                // The unit from Einheit_Aufheizrate is carried onto the heating rate parameter.
                Assert.Equal("K/h", P("HeatingRate", doc.HeatTreatmentData.Parameters).Unit);

                Assert.Equal(2, doc.JointData.Layers.Count);
                Layer mag = doc.JointData.Layers[0], stick = doc.JointData.Layers[1];
                Assert.Equal("135", mag.WeldingProcess.Metadata.Number);
                // Raupe_bis is empty for the first layer, so the pass range becomes 1 to 1 from
                // Raupe_von alone.
                Assert.Equal(new object[] { 1, 1 }, P("TestPassNumber", mag.Parameters).Values);
                // The comma-separated Schweissposition value of the weld data is split into one
                // value per position on the layer.
                Assert.Equal(new object[] { "PA", "PB" }, P("WeldingPositions", mag.Parameters).Values);
                // Pendeln "Weaving pass" gives this layer a weaving group. Layer 2's "Stringer
                // bead" gives none, as checked further down.
                Assert.Single(mag.ParameterGroups, g => g.Metadata.Name == "WeavingParameters");
                // Only the polarity "DC+" is kept from "DC+ reverse".
                Assert.Equal("DC+", P("CurrentPolarity", G(mag.WeldingProcess, "ElectricalParameters")).Value);
                // The text "180 - 220" becomes two doubles, minimum then maximum.
                Assert.Equal(new object[] { 180.0, 220.0 }, P("WeldingCurrent", G(mag.WeldingProcess, "ElectricalParameters")).Values);
                // Built from the gas name and the share fields that have values. The empty O2, H2,
                // N2 and He fields add nothing.
                Assert.Equal("M21, 82Ar, 18CO2", P("ShieldingGas", G(mag.WeldingProcess, "ShieldingGas")).Value);
                // The file holds no heat input, so this range is computed from the imported
                // current, voltage and speed ranges.
                Assert.Equal("4.75 - 9.15", P("HeatInput", mag.WeldingProcess.Parameters).Value);
                Assert.Equal("111", stick.WeldingProcess.Metadata.Number);
                Assert.Equal(new object[] { 2, 4 }, P("TestPassNumber", stick.Parameters).Values);
                Assert.Empty(stick.ParameterGroups);
                // Process 111 takes its current in the manual electrical group.
                Assert.Equal(new object[] { 90.0, 110.0 }, P("WeldingCurrent", G(stick.WeldingProcess, "ManualElectricalParameters")).Values);
                // The single drying temperature fills both ends of the range.
                Assert.Equal(new object[] { 350.0, 350.0 }, P("FluxDryingTemperature", G(stick.WeldingProcess, "Drying")).Values);
                // The travel speed of 10 has no place in the manual group, so it is logged.
                Assert.Contains("Layer 2, ManualElectricalParameters Cannot Import TravelSpeed", logText);

                JointDrawing drawing = doc.JointData.JointDrawing;
                var design = Assert.IsType<ButtWeldDesign>(drawing.Design);
                Assert.Equal(2, design.Gap);
                var left = Assert.IsType<YComponent>(design.Component1);
                // The 30 degrees from Winkel_oben_links arrive in radians: π/6 ≈ 0.5236. Values
                // are rounded to four places before comparing.
                Assert.Equal(new[] { 12, 0.5236 }, new[] { left.Thickness, left.TopAngle }.Select(v => Math.Round(v, 4)));
                var right = Assert.IsType<UComponent>(design.Component2);
                // These are the thickness, Radius_oben_rechts and Steg_rechts of the right part.
                Assert.Equal(new[] { 10f, 4f, 1f }, new[] { right.Thickness, right.TopRadius, right.Face });
                // Rotation=90 degrees becomes π/2 radians, compared to five decimals.
                Assert.Equal(Math.PI / 2, drawing.PreviewRotationAngle, 5);
                // The VB part draws the weld build-up: the bead runs through canvas point (200, 150)
                // of 400, here pixel (600, 450).
                Assert.True(drawing.IsExternalWBDxf);
                // The factor 3 between the 1200-pixel bitmap and the 400-unit canvas turns (200,
                // 150) into (600, 450).
                Assert.Equal(new Size(1200, 1200), drawing.DrawingWBBmp.Size);
                // Range(-4, 9) gives offsets -4 to 4, so nine pixels along each axis through (600,
                // 450) are searched. One opaque, mostly red pixel (red above 200, green and blue
                // below 80) is enough.
                Assert.Contains(Enumerable.Range(-4, 9).SelectMany(d => new[] { drawing.DrawingWBBmp.GetPixel(600 + d, 450), drawing.DrawingWBBmp.GetPixel(600, 450 + d) }),
                    c => c.A > 0 && c.R > 200 && c.G < 80 && c.B < 80);
            }
        }
    }
}
