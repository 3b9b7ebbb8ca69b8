/*
 * Builds the outline and dimensions of a bevelled plate end for a corner weld from Thickness,
 * Width, DeltaX and BevelAngle. Each setter sets Dirty only when the value changes. Create
 * validates the inputs, clears the old segments and dimensions, resets Dirty and rebuilds them.
 * The plate lies between y = 0 and y = Thickness, and the bevel's bottom corner is at x = DeltaX.
 */
using System;
using System.Linq;
using WPSMaker.Domain.JointDesign.Segment;
using System.Drawing;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public class CornerWeldOpenPlateComponent : ThickComponent
    {
        /// <summary>
        /// Bevel angle in radians, measured from the vertical; Create turns its tangent into a
        /// horizontal shift.
        /// </summary>
        private double bevelAngle;
        private float deltaX;
        private float width;

        public CornerWeldOpenPlateComponent()
        {
            this.Name = "OpenPlateComponent";
            this.Type = ComponentType.CornerWeldOpenPlate; 
        }
        public double BevelAngle
        {
            get
            {
                return bevelAngle;
            }
            set
            {
                if (this.bevelAngle != value)
                {
                    this.bevelAngle = value;
                    this.Dirty = true;
                }
            }
        }
        public float DeltaX
        {
            get
            {
                return deltaX;
            }
            set
            {
                if (this.deltaX != value)
                {
                    this.deltaX = value;
                    this.Dirty = true;
                }
            }
        }
        public float Width
        {
            get
            {
                return width;
            }
            set
            {
                if(this.width != value)
                {
                    this.width = value;
                    this.Dirty = true;
                }
            }
        }
        protected override void Create()
        {
            // Invalid input returns before anything is cleared, so the previous segments,
            // dimensions and Dirty flag stay as they were.
            if (!this.IsValidGeometry()) return;

            this.segments.Clear();
            this.dimensions.Clear();
            this.Dirty = false;

            PolyLine outerOpenPlatePolyLine = new PolyLine();
            double angle = this.BevelAngle;
            // The horizontal run of the bevel: for angle π/4 and thickness 10, it is 10.
            float bevelShift = (float)(Math.Tan(angle) * this.Thickness);
            // The vertices trace the top edge, the bevel face and the bottom edge. With DeltaX 5,
            // Width 50, thickness 10 and angle π/4 they are (-55,10), (-5,10), (5,0) and (-55,0),
            // so the top is Width long and the bottom is Width plus the shift.
            outerOpenPlatePolyLine.Vertices.Add(new Vertex(new PointF(this.DeltaX - this.Width - bevelShift, this.Thickness), 0));
            outerOpenPlatePolyLine.Vertices.Add(new Vertex(new PointF(this.DeltaX - bevelShift, this.Thickness), 0));
            outerOpenPlatePolyLine.Vertices.Add(new Vertex(new PointF(this.DeltaX, 0), 0));
            outerOpenPlatePolyLine.Vertices.Add(new Vertex(new PointF(this.DeltaX - this.Width - bevelShift, 0), 0));
            this.segments.Add(outerOpenPlatePolyLine);

            // ============ dimensioning ============

            this.LabelPosition = new PointF(0.7f * (this.DeltaX - this.Width - bevelShift), 0.5f * this.Thickness);
            
            // Skipped when the shift is zero within epsilon, as for a zero angle or zero
            // thickness, because both rays would then point straight up.
            if (!DoubleExtensions.EqualsEpsilon(bevelShift, 0, DoubleExtensions.DefaultEpsilon))
            {
                AngularDimension bevelAngleDim = new AngularDimension(new PointF(this.DeltaX, 0), new PointF(this.DeltaX, this.Thickness),
                        new PointF(this.DeltaX - bevelShift, this.Thickness));
                // The arc radius is thickness plus 5; the overhang dimension below is offset 8
                // beyond that.
                bevelAngleDim.Radius = this.Thickness+5;
                bevelAngleDim.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
                this.dimensions.Add(bevelAngleDim);
            }
            if (!DoubleExtensions.EqualsEpsilon(DeltaX, 0, DoubleExtensions.DefaultEpsilon))
            {
                // Min and max order the ends whichever side DeltaX is on: DeltaX -3 measures from
                // -3 to 0, and DeltaX 3 from 0 to 3.
                LineLengthDimension overhangDim = new LineLengthDimension(new Line(new PointF(Math.Min(DeltaX, 0), 0),
                     new PointF(Math.Max(DeltaX, 0), 0)));
                overhangDim.Above = true;
                overhangDim.Distance = this.Thickness + 5 + 8;
                this.dimensions.Add(overhangDim);
            }
            AlignedDimension thicknessDim = new AlignedDimension();
            // Placed at 0.9 of the left end's x, with the label at 0.7; a left end at -55 puts
            // them at -49.5 and -38.5.
            thicknessDim.Point1 = new PointF(0.9f * (DeltaX - Width - bevelShift), Thickness);
            thicknessDim.Point2 = new PointF(0.9f * (DeltaX - Width - bevelShift), 0);
            this.dimensions.Add(thicknessDim);
        }
        /// <summary>
        /// Rejects negative width or thickness and angles outside ±π/2; DeltaX is never checked,
        /// and zero values pass.
        /// </summary>
        protected override bool IsValidGeometry()
        {
            if (this.Width < 0)
                return false;
            if (this.Thickness < 0)
                return false;
            if (this.BevelAngle < -Math.PI/2 || this.BevelAngle > Math.PI/2)
                return false;
            return true;
        }
    }
}
