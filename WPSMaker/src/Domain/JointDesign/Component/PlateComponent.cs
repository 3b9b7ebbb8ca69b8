/*
 * Builds a closed rectangular plate outline from Length, Thickness and Alignment, plus a thickness
 * dimension and a label position. It keeps its own Thickness field instead of using the thick base
 * class. Setters set Dirty only on a real change. Create checks IsValidGeometry, clears the old
 * segments and dimensions, resets Dirty and rebuilds them.
 */
using System;
using WPSMaker.Domain.JointDesign.Segment;
using System.Drawing;
using WPSMaker.Domain.JointDesign.Dimension;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public class PlateComponent : ComponentBase
    {
        /// <summary>
        /// Alignment is the fraction of Length placed left of the origin.
        /// </summary>
        private float alignment, length, thickness;

        public PlateComponent()
        {
            this.Name = "PlateComponent";
            this.Type = ComponentType.Plate;
        }
        public float Alignment
        {
            get
            {
                return alignment;
            }
            set
            {
                if (this.alignment != value)
                {
                    this.alignment = value;
                    this.Dirty = true;
                }
            }
        }
        public float Length
        {
            get
            {
                return length;
            }
            set
            {
                if (this.length != value)
                {
                    this.length = value;
                    this.Dirty = true;
                }
            }
        }
        public float Thickness
        {
            get
            {
                return thickness;
            }
            set
            {
                if (this.thickness != value)
                {
                    this.thickness = value;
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
            plateOutlinePolyLine.IsClosed = true;
            // With Alignment 0.5 and Length 100, the plate spans x from -50 to 50; with Alignment
            // 0 it spans 0 to 100. The thickness runs downward from y = 0.
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF(-this.Alignment * this.Length, 0), 0));
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF((1 - this.Alignment) * this.Length, 0), 0));
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF((1 - this.Alignment) * this.Length, -this.Thickness), 0));
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF(-this.Alignment * this.Length, -this.Thickness), 0));
            plateOutlinePolyLine.Vertices.Add(new Vertex(new PointF(-this.Alignment * this.Length, 0), 0));
            this.segments.Add(plateOutlinePolyLine);

            // dimensioning
            this.LabelPosition = new PointF(-0.7f * this.Alignment * this.Length, -0.5f * this.Thickness);
            AlignedDimension thicknessDim = new AlignedDimension();
            thicknessDim.Point1 = new PointF(-0.9f * this.Alignment * this.Length, 0);
            thicknessDim.Point2 = new PointF(-0.9f * this.Alignment * this.Length, -this.Thickness);
            this.dimensions.Add(thicknessDim);
        }
    }
}
