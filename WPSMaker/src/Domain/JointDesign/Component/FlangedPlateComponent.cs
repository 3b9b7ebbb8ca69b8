/*
 * Builds the cross-section of a plate bent through a quarter turn, from Thickness, TopRadius and
 * LeftExtensionLineLength. Setters set Dirty only on a real change. Create validates the inputs,
 * clears the old segments and dimensions, resets Dirty and rebuilds them. The bend is an inner arc
 * of radius TopRadius and a concentric outer arc of radius TopRadius plus Thickness. Their
 * endpoints feed one polyline whose vertex bulges encode the curves, ending in a straight leg that
 * runs to the left.
 */
using System;
using WPSMaker.Domain.JointDesign.Segment;
using System.Drawing;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public class FlangedPlateComponent : ThickComponent
    {
        /// <summary>
        /// Length of the straight leg running left from the inner arc's end.
        /// </summary>
        private float leftExtensionLineLength;
        private float topRadius;

        public FlangedPlateComponent()
        {
            this.Name = "FlangedPlateComponent";
            this.Type = ComponentType.FlangedPlate;
        }

        public float LeftExtensionLineLength
        {
            get
            {
                return leftExtensionLineLength;
            }
            set
            {
                if (this.leftExtensionLineLength != value)
                {
                    this.leftExtensionLineLength = value;
                    this.Dirty = true;
                }
            }
        }
        public float TopRadius
        {
            get
            {
                return topRadius;
            }
            set
            {
                if (this.topRadius != value)
                {
                    this.topRadius = value;
                    this.Dirty = true;
                }
            }
        }
        protected override void Create()
        {
            if (!this.IsValidGeometry()) return;

            this.segments.Clear();
            this.dimensions.Clear();
            this.Dirty = false;

            PolyLine plateOutlinePolyLine = new PolyLine();
            Arc lowerArc = new Arc();
            lowerArc.Radius = this.TopRadius;
            lowerArc.BeginningAngle = 0;
            lowerArc.EndAngle = -Math.PI / 2;
            lowerArc.Clockwise = true;
            // The centre lies TopRadius plus Thickness left of the origin. For radius 5 and
            // thickness 3, both arcs are centred at (-8, 0), and the outer radius is 8.
            lowerArc.Center = new PointF(-this.Thickness - this.TopRadius, 0);
            Arc upperArc = new Arc();
            upperArc.Radius = this.TopRadius + this.Thickness;
            upperArc.Center = lowerArc.Center;
            upperArc.Clockwise = true;
            upperArc.BeginningAngle = 0;
            upperArc.EndAngle =  -Math.PI / 2;

            // Shared by the first and last vertices, the label and the thickness dimension, so all
            // of them move with LeftExtensionLineLength.
            PointF leftMostPoint = new PointF(lowerArc.End.X - this.LeftExtensionLineLength, lowerArc.End.Y);
            plateOutlinePolyLine.Vertices.Add(new Vertex(leftMostPoint, 0));
            // The bulge is tan(sweep/4), here tan(π/8) for the quarter turn.
            plateOutlinePolyLine.Vertices.Add(new Vertex(lowerArc.End, Math.Tan((lowerArc.BeginningAngle - lowerArc.EndAngle) / 4)));
            // A zero bulge makes the step across the thickness, from the inner arc's beginning to
            // the outer arc's beginning, a straight segment.
            plateOutlinePolyLine.Vertices.Add(new Vertex(lowerArc.Beginning, 0));
            // The outer arc is walked from beginning to end, against the direction of the inner
            // one, so its bulge is negative, about -0.414.
            plateOutlinePolyLine.Vertices.Add(new Vertex(upperArc.Beginning, Math.Tan((upperArc.EndAngle - upperArc.BeginningAngle) / 4)));
            plateOutlinePolyLine.Vertices.Add(new Vertex(upperArc.End, 0));
            // The last point is exactly Thickness below the left end, so the leg keeps the full
            // plate thickness.
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF(leftMostPoint.X, leftMostPoint.Y - this.Thickness), 0));
            this.segments.Add(plateOutlinePolyLine);

            OrientationLine direction = new OrientationLine();
            // Sits at y = -TopRadius - Thickness/2, which is -6.5 for radius 5 and thickness 3,
            // and runs from x = 0 to the left end.
            direction.Beginning = new PointF(0, -this.TopRadius - this.Thickness / 2);
            direction.End = new PointF(leftMostPoint.X, -this.TopRadius - this.Thickness / 2);
            this.segments.Add(direction);

            // ============ dimensioning ============

            this.LabelPosition = new PointF(1.2f * leftMostPoint.X, -this.TopRadius - this.Thickness / 2);
            
            // thickness
            AlignedDimension thicknessDim = new AlignedDimension();
            // Drawn at 0.7 of the left end's x and spans Thickness downward from the leg's upper
            // line; the label sits further out at 1.2 of that x.
            thicknessDim.Point1 = new PointF(0.7f * leftMostPoint.X, leftMostPoint.Y);
            thicknessDim.Point2 = new PointF(thicknessDim.Point1.X, leftMostPoint.Y - this.Thickness);
            this.dimensions.Add(thicknessDim);
            // radius
            ArcRadiusDimension radiusDim = new ArcRadiusDimension(lowerArc);
            this.dimensions.Add(radiusDim);
        }
        /// <summary>
        /// Only a negative radius or thickness fails; zero values and any extension length pass.
        /// </summary>
        protected override bool IsValidGeometry()
        {
            if (this.topRadius < 0)
                return false;
            if (this.Thickness < 0)
                return false;
            return true;
        }
    }
}
