using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Model;
using WPSMaker.ViewModel.JointDesignVMs;
using WW.Cad.IO;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using Xunit;

namespace WPSMaker.Tests
{
    /// <summary>
    /// The joint design and weld build-up dialogs' jobs. Under Mono neither dialog view model loads:
    /// JointDrawingVM holds a DxfModelUC (PresentationFramework) and every DesignBaseVM names
    /// JointDesignDialog in InitSelectDesignButtonIsChecked. So each test takes the steps the
    /// command takes, on the members it calls that do load: JointDrawing (what JointDrawingVM
    /// writes through to), DesignBase, the component view models, DxfWriter/CadReader and
    /// DimensionFilter. Design types are passed by name: an InlineData holding an enum of
    /// WPSMaker.exe makes the test adapter drop every test of the assembly under Mono.
    /// </summary>
    [Collection("Program")]
    public class JointDesignVMTests : IDisposable
    {
        private readonly JointDrawing drawing;
        private readonly string dir = Path.Combine(Path.GetTempPath(), "jd-" + Guid.NewGuid().ToString("N"));

        public JointDesignVMTests()
        {
            MetadataManager.Instance.Load(Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), "Resources", "metadata.xml"));
            UserSettingsManager.Instance.Create();
            var doc = new WpsDocument();
            doc.CreateNew();
            drawing = doc.JointData.JointDrawing;
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        /// <summary>SelectDesignCommand: CreateDesign, Clear, the new design (external flags reset), OnDataChanged.</summary>
        private DesignBase Select(string type)
        {
            DesignBase design = DesignBase.CreateDesign((DesignType)Enum.Parse(typeof(DesignType), type));
            drawing.Clear();
            drawing.Design = design;
            Redraw();
            return design;
        }

        /// <summary>JointDesignDialogVM.OnDataChanged.</summary>
        private void Redraw()
        {
            drawing.UpdateDrawingDxf();
            drawing.UpdateBoundsDxf();
        }

        /// <summary>Entities of type T in model space and inside the inserted blocks.</summary>
        private static int Count<T>(IEnumerable<DxfEntity> entities)
        {
            return entities.OfType<T>().Count() + entities.OfType<DxfInsert>().Sum(i => Count<T>(i.Block.Entities));
        }

        private static string Bounds(JointDrawing d)
        {
            return d.Corner1 == null ? "none" : string.Format("{0:F3} {1:F3} {2:F3} {3:F3}", d.Corner1.X, d.Corner1.Y, d.Corner2.X, d.Corner2.Y);
        }

        private string WritePicture()
        {
            string png = Path.Combine(dir, "joint.png");
            using (var bmp = new Bitmap(40, 30))
            {
                bmp.Save(png, ImageFormat.Png);
            }
            return png;
        }

        [Theory]
        [InlineData("ButtWeld", 0)]
        [InlineData("FilletWeld", 1)]
        [InlineData("CornerWeld", 2)]
        [InlineData("OverlapWeld", 2)]
        [InlineData("FlangedWeld", 2)]
        public void EachDesignReplacesTheDrawingWithItsOwn(string type, int components)
        {
            drawing.DrawingJDBmp = new Bitmap(WritePicture());
            drawing.IsExternalJDDxf = true;

            Select(type);

            Assert.Null(drawing.DrawingJDBmp);
            Assert.False(drawing.IsExternalJDDxf);
            Assert.Equal(components, drawing.DrawingJDDxf.Entities.OfType<DxfInsert>().Count());
            Assert.Equal(components, drawing.DrawingWBDxf.Entities.Count);
            // The joint design drawing is dimensioned, the weld build-up one is not.
            Assert.Equal(components > 0, Count<DxfDimension>(drawing.DrawingJDDxf.Entities) > 0);
            Assert.Equal(0, Count<DxfDimension>(drawing.DrawingWBDxf.Entities));
            Assert.NotNull(drawing.Corner1);
            if (components > 0)
            {
                Assert.True(drawing.Corner1.X < drawing.Corner2.X && drawing.Corner1.Y < drawing.Corner2.Y, Bounds(drawing));
            }
        }

        [Theory]
        [InlineData("FilletWeld", 1, "Thickness", 20f)]
        [InlineData("CornerWeld", 1, "Thickness", 25f)]
        [InlineData("OverlapWeld", 2, "Thickness", 6f)]
        [InlineData("FlangedWeld", 1, "LeftExtensionLineLength", 30f)]
        [InlineData("ButtWeld", 2, "Thickness", 30f)]
        public void ComponentFieldChangeRedraws(string type, int number, string property, float value)
        {
            DesignBase design = Select(type);
            if (design.Component1 == null)
            {
                // What the butt weld's left and right pickers call.
                design.SetDefaultComponent(ComponentType.I, 1);
                design.SetDefaultComponent(ComponentType.Y, 2);
                Redraw();
            }
            DxfModel before = drawing.DrawingJDDxf;
            string boundsBefore = Bounds(drawing);
            ComponentBaseVM componentVM = ComponentBaseVM.CreateComponentVM(number == 1 ? design.Component1 : design.Component2);
            var raised = new List<string>();
            componentVM.PropertyChanged += (s, e) => raised.Add(e.PropertyName);

            // As the component view's binding writes it; DesignBaseVM turns the notification into
            // "Design", on which the dialog redraws.
            componentVM.GetType().GetProperty(property).SetValue(componentVM, value);
            Redraw();

            Assert.Equal(new[] { property }, raised);
            Assert.Equal(value, Convert.ToSingle(componentVM.Component.GetType().GetProperty(property).GetValue(componentVM.Component)));
            Assert.NotSame(before, drawing.DrawingJDDxf);
            Assert.NotEqual(boundsBefore, Bounds(drawing));
        }

        [Fact]
        public void ExportedDrawingImportsBackAsExternalDrawing()
        {
            Select("CornerWeld");
            DxfModel generated = drawing.DrawingJDDxf;
            string generatedBounds = Bounds(drawing);
            string file = Path.Combine(dir, "joint.dxf");

            // ExportDxfCommand writes the joint design drawing ...
            DxfWriter.Write(file, drawing.DrawingJDDxf);

            // ... and ImportCommand's importDxf reads it twice, strips the dimensions off the
            // weld build-up copy, clears and marks both as external.
            DxfModel jd = CadReader.Read(file);
            DxfModel wb = CadReader.Read(file);
            typeof(DesignBase).Assembly.GetType("WPSMaker.Domain.JointDesign.Dimension.DimensionFilter")
                .GetMethod("RemoveDimensions", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { wb });
            drawing.Clear();
            drawing.DrawingJDDxf = jd;
            drawing.IsExternalJDDxf = true;
            drawing.DrawingWBDxf = wb;
            drawing.IsExternalWBDxf = true;
            Redraw();

            Assert.Null(drawing.Design);
            Assert.Same(jd, drawing.DrawingJDDxf);
            Assert.Same(wb, drawing.DrawingWBDxf);
            Assert.Equal(generated.Entities.Count, jd.Entities.Count);
            Assert.Equal(Count<DxfDimension>(generated.Entities), Count<DxfDimension>(jd.Entities));
            Assert.Equal(0, Count<DxfDimension>(wb.Entities));
            // The bounds come from the dimension-free copy: those of the generated build-up drawing.
            Assert.Equal(generatedBounds, Bounds(drawing));
        }

        [Fact]
        public void PictureReplacesTheDrawing()
        {
            Select("OverlapWeld");

            // JointDesignDialogVM.importBmp: read, Clear, a copy for each drawing, OnDataChanged.
            var picture = new Bitmap(WritePicture());
            drawing.Clear();
            drawing.DrawingJDBmp = new Bitmap(picture);
            drawing.DrawingWBBmp = new Bitmap(picture);
            Redraw();

            Assert.Null(drawing.Design);
            Assert.Null(drawing.DrawingJDDxf);
            Assert.Null(drawing.DrawingWBDxf);
            Assert.Equal("none", Bounds(drawing));
            Assert.Equal(new Size(40, 30), drawing.DrawingJDBmp.Size);
            Assert.NotSame(drawing.DrawingJDBmp, drawing.DrawingWBBmp);
        }

        [Theory]
        [InlineData("FilletWeld")]
        [InlineData(null)]
        public void WeldBuildupImportAndClear(string type)
        {
            if (type != null)
            {
                Select(type);
            }
            string file = Path.Combine(dir, "buildup.dxf");
            DxfWriter.Write(file, DesignBase.CreateDesign(DesignType.OverlapWeld).GetDxf(false));

            // WeldBuildupDialogVM.importDxf, then OnDataChanged (UpdateDrawingDxf only).
            DxfModel imported = CadReader.Read(file);
            drawing.DrawingWBDxf = imported;
            drawing.IsExternalWBDxf = true;
            drawing.DrawingWBBmp = null;
            drawing.WBSegments = new List<WeldBuildupSegment>();
            drawing.UpdateDrawingDxf();

            Assert.Same(imported, drawing.DrawingWBDxf);
            Assert.Equal(2, imported.Entities.Count);
            Assert.Equal(type != null, drawing.DrawingJDDxf != null);

            // ClearCommand, once confirmed (it asks only while there are segments, a picture or a
            // joint design drawing), then OnDataChanged.
            drawing.DrawingWBDxf = null;
            drawing.IsExternalWBDxf = false;
            drawing.DrawingWBBmp = null;
            drawing.WBSegments = new List<WeldBuildupSegment>();
            drawing.UpdateDrawingDxf();

            if (type == null)
            {
                Assert.Null(drawing.DrawingWBDxf);
            }
            else
            {
                Assert.Equal(1, drawing.DrawingWBDxf.Entities.Count);
                Assert.Equal(0, Count<DxfDimension>(drawing.DrawingWBDxf.Entities));
            }
        }
    }
}
