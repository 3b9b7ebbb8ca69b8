/*
 * Builds joint designs in code, draws them into CAD models and checks the drawn geometry. Each
 * design must draw both chosen components, and a radial dimension must match the arc it labels. A
 * fillet weld's plate orientation must move the plate and be kept through saving and opening. Two
 * helpers turn a model into lists of entity types and into rounded corner coordinates for
 * comparison.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Domain.JointDesign;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Logic;
using WW.Cad.Drawing;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;
using WW.Math;
using Xunit;
using static WPSMaker.Tests.ProgramFixture;

namespace WPSMaker.Tests
{
    public class JointDesignTests
    {
        /// <summary>Entity kinds of the model space and of each block, by block name.</summary>
        private static string[] Describe(DxfModel model)
        {
            // Gives one string per block, "Name: Type Type …", then a last string with the model
            // space entity types. Equal arrays mean the same entity kinds in the same order.
            return model.Blocks.Select(b => b.Name + ": " + string.Join(" ", b.Entities.Select(e => e.GetType().Name)))
                .Concat(new[] { string.Join(" ", model.Entities.Select(e => e.GetType().Name)) }).ToArray();
        }

        private static double[] Bounds(DxfModel model)
        {
            var calculator = new BoundsCalculator();
            calculator.GetBounds(model);
            Point3D c1 = calculator.Bounds.Corner1, c2 = calculator.Bounds.Corner2;
            // Returned as minimum X, minimum Y, maximum X and maximum Y, rounded to six places.
            return new[] { c1.X, c1.Y, c2.X, c2.Y }.Select(v => Math.Round(v, 6)).ToArray();
        }

        /// <summary>Together the rows use every component a design offers.</summary>
        [Theory]
        [InlineData("ButtWeld", "I", "Y", 2)]
        [InlineData("ButtWeld", "X", "DU", 0)]
        [InlineData("ButtWeld", "U", "U", 1)]
        [InlineData("FilletWeld", "Plate", "Y", 1)]
        [InlineData("CornerWeld", "CornerWeldOpenPlate", "CornerWeldOpenPlate", 0)]
        [InlineData("OverlapWeld", "Plate", "Plate", 1.5)]
        [InlineData("FlangedWeld", "FlangedPlate", "FlangedPlate", 1)]
        public void EveryDesignDrawsBothComponents(string type, string component1, string component2, double gap)
        {
            // Enum values in InlineData make test discovery load PresentationCore, which Mono lacks.
            var first = (ComponentType)Enum.Parse(typeof(ComponentType), component1);
            var second = (ComponentType)Enum.Parse(typeof(ComponentType), component2);
            DesignBase design = DesignBase.CreateDesign((DesignType)Enum.Parse(typeof(DesignType), type));
            // As the dialog does, a component the design does not bring yet is chosen.
            if (design.Component1?.Type != first) design.SetDefaultComponent(first, 1);
            // A component is replaced at position 1 or 2 only when the design's current one
            // differs. The null-conditional covers a design that starts without that component.
            if (design.Component2?.Type != second) design.SetDefaultComponent(second, 2);
            // Reflection is used because only some designs have a Gap. For the others GetProperty
            // returns null, and the ?. skips the call.
            design.GetType().GetProperty("Gap")?.SetValue(design, gap);
            design.SetCanvasSize(new System.Windows.Point(400, 300));
            design.DimensioningFontSize = 8;
            Assert.Equal(new[] { first, second }, new[] { design.Component1.Type, design.Component2.Type });
            var drawing = new JointDrawing { Design = design };

            drawing.UpdateDrawingDxf();
            drawing.UpdateBoundsDxf();

            // Each component becomes a block named after it with its position, 1 or 2, appended,
            // in that order.
            Assert.Equal(new[] { design.Component1.Name + 1, design.Component2.Name + 2 }, drawing.DrawingJDDxf.Blocks.Select(b => b.Name));
            // Drawn again, the dimensions are not doubled.
            Assert.Equal(Describe(drawing.DrawingJDDxf), Describe(design.GetDxf(true)));
            // The corners come from the weld build-up drawing; it and the joint design drawing hold both components.
            BoundingBox3 box = design.ComputeBoundingBox();
            // A size above zero shows the design has some extent, so an empty box cannot pass the
            // corner checks below.
            Assert.True(box.Size() > 0);
            Assert.True(drawing.Corner1.X <= box.Corner1.X + 1e-6 && drawing.Corner1.Y <= box.Corner1.Y + 1e-6);
            Assert.True(drawing.Corner2.X >= box.Corner2.X - 1e-6 && drawing.Corner2.Y >= box.Corner2.Y - 1e-6);
            double[] jd = Bounds(drawing.DrawingJDDxf);
            // The joint design drawing's horizontal extent must reach at least from Corner1 to
            // Corner2, within 1e-6.
            Assert.True(jd[0] <= drawing.Corner1.X + 1e-6 && jd[2] >= drawing.Corner2.X - 1e-6);
        }

        [Fact]
        public void ArcIsDrawnAtTheRadiusItIsDimensionedWith()
        {
            DesignBase design = DesignBase.CreateDesign(DesignType.ButtWeld);
            design.SetDefaultComponent(ComponentType.U, 1);
            design.SetDefaultComponent(ComponentType.U, 2);

            foreach (DxfBlock block in design.GetDxf(true).Blocks)
            {
                // Each U component's outline is one lightweight polyline with a bulged, that is
                // arc, segment. The first vertex with a bulge starts that arc.
                var outline = block.Entities.OfType<DxfLwPolyline>().Single(p => p.Vertices.Any(v => v.Bulge != 0));
                int i = outline.Vertices.FindIndex(v => v.Bulge != 0);
                Point2D a = outline.Vertices[i].Position, b = outline.Vertices[i + 1].Position;
                double bulge = Math.Abs(outline.Vertices[i].Bulge), chord = Math.Sqrt((b.X - a.X) * (b.X - a.X) + (b.Y - a.Y) * (b.Y - a.Y));
                var dimension = block.Entities.OfType<DxfDimension.Radial>().Single();
                Point3D c = dimension.Center, r = dimension.ArcLineIntersectionPoint;
                // An arc segment's radius is chord × (1 + bulge²) / (4 × bulge), where the bulge
                // is the tangent of a quarter of the included angle. A half circle has bulge 1 and
                // chord 2r, which gives r. The radius must equal the distance from the dimension's
                // center to its arc point, to four places.
                Assert.Equal(Math.Sqrt((r.X - c.X) * (r.X - c.X) + (r.Y - c.Y) * (r.Y - c.Y)), chord * (1 + bulge * bulge) / (4 * bulge), 4);
            }
        }
    }

    /// <summary>Saves and opens a document, so it runs with the program's metadata.</summary>
    [Collection("Program")]
    public class FilletWeldPlateOrientationTests
    {
        /// <summary>The middle of the plate (part 1) as drawn.</summary>
        private static double PlateMiddle(JointDrawing drawing)
        {
            var vertices = drawing.DrawingJDDxf.Blocks["PlateComponent1"].Entities.OfType<DxfLwPolyline>().Single().Vertices;
            // This is half way between the outline's smallest and largest X, so moving the plate
            // left or right shifts the value.
            return (vertices.Min(v => v.Position.X) + vertices.Max(v => v.Position.X)) / 2;
        }

        [Fact]
        public void PlateOrientationPlacesThePlateAndSurvivesOpeningTheDocument()
        {
            WpsDocument doc = WpsDocumentLogic.CreateNew();
            JointDrawing drawing = doc.JointData.JointDrawing;
            var design = (FilletWeldDesign)DesignBase.CreateDesign(DesignType.FilletWeld);
            design.SetDefaultComponent(ComponentType.Y, 2);
            drawing.Design = design;
            var middle = new Dictionary<FilletWeldPlateOrientation, double>();
            // Left comes last and is saved.
            foreach (FilletWeldPlateOrientation orientation in new[] { FilletWeldPlateOrientation.Centered, FilletWeldPlateOrientation.Right, FilletWeldPlateOrientation.Left })
            {
                // SelectPlateOrientationCmd, then the dialog's OnDataChanged.
                design.PlateOrientation = orientation;
                drawing.UpdateDrawingDxf();
                middle[orientation] = PlateMiddle(drawing);
            }
            // Left and right are both judged against centered, so the plate must move to opposite
            // sides.
            Assert.True(middle[FilletWeldPlateOrientation.Left] < middle[FilletWeldPlateOrientation.Centered]);
            Assert.True(middle[FilletWeldPlateOrientation.Right] > middle[FilletWeldPlateOrientation.Centered]);

            using (var files = new Installed())
            {
                string path = files.Keep(TempFile(".wpsx"));
                WpsDocumentLogic.Save(doc, path);
                JointDrawing opened = WpsDocumentLogic.Load(path).JointData.JointDrawing;
                // Opening the document makes the drawing again (JointDrawingVM).
                opened.UpdateDrawingDxf();

                // The reopened drawing places the plate where the Left drawing did, to six places,
                // so the orientation was written and read back.
                Assert.Equal(middle[FilletWeldPlateOrientation.Left], PlateMiddle(opened), 6);
            }
        }
    }
}
