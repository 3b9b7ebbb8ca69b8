/*
 * Builds a plate edge centred on the x axis from Thickness, Width and BevelAngle. Setters set
 * Dirty only on a real change. Create validates the inputs, clears the old segments and
 * dimensions, resets Dirty, then adds an outline, a centre orientation line and a thickness
 * dimension.
 */
using System;
using WPSMaker.Domain.JointDesign.Segment;
using System.Drawing;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public class IComponent : ThickComponent
    {
        private double bevelAngle;
        private float width;
        public IComponent()
        {
            this.Name = "IComponent";
            this.Type = ComponentType.I;
        }
        #region Properties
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
        public float Width
        {
            get
            {
                return width;
            }
            set
            {
                if (this.width != value)
                {
                    this.width = value;
                    this.Dirty = true;
                }
            }
        }
        #endregion
        #region Methods

        protected override void Create()
        {
            if (!this.IsValidGeometry()) return;

            this.segments.Clear();
            this.dimensions.Clear();
            this.Dirty = false;

            // Create Points
            PolyLine backingBarPolyline = new PolyLine();
            // Half the bevel's horizontal run, because the face is split evenly about y = 0. For
            // angle π/4 and thickness 10 this gives 5, so the face runs from (-5, 5) to (5, -5)
            // through the origin.
            float smallBevelShift = (float)(Math.Tan(this.BevelAngle) * 0.5 * this.Thickness);
            // The plate extends left to x = -Width, between y = Thickness/2 and y = -Thickness/2.
            backingBarPolyline.Vertices.Add(new Vertex(new PointF(-this.Width, 0.5f * this.Thickness), 0));
            backingBarPolyline.Vertices.Add(new Vertex(new PointF(-smallBevelShift, 0.5f * this.Thickness), 0));
            backingBarPolyline.Vertices.Add(new Vertex(new PointF(smallBevelShift, -0.5f * this.Thickness), 0));
            backingBarPolyline.Vertices.Add(new Vertex(new PointF(-this.Width, -0.5f * this.Thickness), 0));
            this.segments.Add(backingBarPolyline);
            OrientationLine orientaionLine = new OrientationLine();
            // Follows the centre line from the edge at the origin to the far end at -Width.
            orientaionLine.Beginning = new PointF(0, 0);
            orientaionLine.End = new PointF(-this.Width, 0);
            this.segments.Add(orientaionLine);

            // dimensioning
            this.LabelPosition = new PointF(-0.7f * this.Width, 0);
            AlignedDimension thicknessDim = new AlignedDimension();
            // Placed 0.9 of the width to the left and spans the full thickness; the label sits at
            // 0.7.
            thicknessDim.Point1 = new PointF(-0.9f * this.Width, 0.5f * this.Thickness);
            thicknessDim.Point2 = new PointF(-0.9f * this.Width, -0.5f * this.Thickness);
            this.dimensions.Add(thicknessDim);
        }
        protected override bool IsValidGeometry()
        {
            if (this.Thickness < 0 || this.Width < 0)
                return false;
            // Accepts angles from 0 to π. Past π/2 the tangent is negative, so the face tilts the
            // other way: 3π/4 with thickness 10 gives a shift of -5.
            if (this.BevelAngle < 0 || this.BevelAngle > Math.PI)
                return false;
            return true;
        }
        #endregion
    }
}
