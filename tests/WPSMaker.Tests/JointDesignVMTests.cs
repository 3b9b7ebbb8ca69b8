using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Model;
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
    /// writes through to), DesignBase and DimensionFilter. Design types are passed by name: an
    /// InlineData holding an enum of WPSMaker.exe makes the test adapter drop every test of the
    /// assembly under Mono.
    /// </summary>
    [Collection("Program")]
    public class JointDesignVMTests
    {
        private readonly JointDrawing drawing;

        public JointDesignVMTests()
        {
            MetadataManager.Instance.Load(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType().Assembly.Location), "Resources", "metadata.xml"));
            UserSettingsManager.Instance.Create();
            var doc = new WpsDocument();
            doc.CreateNew();
            drawing = doc.JointData.JointDrawing;
        }

        /// <summary>SelectDesignCommand: CreateDesign, Clear, the new design (external flags reset), OnDataChanged.</summary>
        private DesignBase Select(string type)
        {
            DesignBase design = DesignBase.CreateDesign((DesignType)Enum.Parse(typeof(DesignType), type));
            drawing.Clear();
            drawing.Design = design;
            drawing.UpdateDrawingDxf();
            drawing.UpdateBoundsDxf();
            return design;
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

        [Theory]
        [InlineData("ButtWeld", 0)]
        [InlineData("FilletWeld", 1)]
        [InlineData("CornerWeld", 2)]
        [InlineData("OverlapWeld", 2)]
        [InlineData("FlangedWeld", 2)]
        public void EachDesignReplacesTheDrawingWithItsOwn(string type, int components)
        {
            drawing.DrawingJDBmp = new Bitmap(40, 30);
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

        /// <summary>
        /// ImportCommand's importDxf strips the dimensions off the weld build-up copy, also those
        /// inside the blocks.
        /// </summary>
        [Fact]
        public void ImportedWeldBuildupCopyLosesItsDimensions()
        {
            DxfModel copy = Select("CornerWeld").GetDxf(true);
            Assert.True(Count<DxfDimension>(copy.Entities) > 0);

            typeof(DesignBase).Assembly.GetType("WPSMaker.Domain.JointDesign.Dimension.DimensionFilter")
                .GetMethod("RemoveDimensions", BindingFlags.Static | BindingFlags.NonPublic).Invoke(null, new object[] { copy });

            Assert.Equal(0, Count<DxfDimension>(copy.Entities));
            Assert.Equal(2, copy.Entities.OfType<DxfInsert>().Count());
        }

        /// <summary>
        /// WeldBuildupDialogVM: an imported drawing is kept while the design is drawn again
        /// (OnDataChanged); ClearCommand brings back the design's own undimensioned drawing.
        /// </summary>
        [Fact]
        public void WeldBuildupImportAndClear()
        {
            Select("FilletWeld");
            DxfModel imported = DesignBase.CreateDesign(DesignType.OverlapWeld).GetDxf(false);
            drawing.DrawingWBDxf = imported;
            drawing.IsExternalWBDxf = true;
            drawing.UpdateDrawingDxf();
            Assert.Same(imported, drawing.DrawingWBDxf);

            drawing.DrawingWBDxf = null;
            drawing.IsExternalWBDxf = false;
            drawing.UpdateDrawingDxf();

            Assert.Single(drawing.DrawingWBDxf.Entities);
            Assert.Equal(0, Count<DxfDimension>(drawing.DrawingWBDxf.Entities));
        }
    }
}
