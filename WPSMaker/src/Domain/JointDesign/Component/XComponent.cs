/*
 * Builds the 2D outline and dimension annotations of a plate edge with a vertical root face and
 * two bevels, from thickness, face height, face position and two bevel angles. Each property
 * setter marks the component dirty only when the value changes. Create checks IsValidGeometry,
 * then rebuilds the segments and dimensions lists from scratch: a polyline outline, an orientation
 * line along y = 0, a label position and five dimensions.
 */
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Domain.JointDesign.Segment;

namespace WPSMaker.Domain.JointDesign.Component
{
    [global::System.Serializable]
    public class XComponent : ThickComponent
    {
        private double bottomAngle;
        private float center;
        private float face;
        private double topAngle;

        public XComponent()
        {
            Name = "XComponent";
            Type = ComponentType.X;
        }

        /// <summary>
        /// Bevel angle in radians below the root face, measured from the vertical. Assigning the
        /// current value leaves Dirty untouched.
        /// </summary>
        public double BottomAngle
        {
            get { return bottomAngle; }

            set
            {
                if (bottomAngle != value)
                {
                    bottomAngle = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Distance from the top surface (y = 0.5*Thickness) down to the middle of the root face,
        /// as Create and IsValidGeometry use it.
        /// </summary>
        public float Center
        {
            get { return center; }

            set
            {
                if (center != value)
                {
                    center = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Height of the vertical root face at x = 0, split evenly above and below the Center
        /// point.
        /// </summary>
        public float Face
        {
            get { return face; }

            set
            {
                if (face != value)
                {
                    face = value;
                    Dirty = true;
                }
            }
        }

        public double TopAngle
        {
            get { return topAngle; }

            set
            {
                if (topAngle != value)
                {
                    topAngle = value;
                    Dirty = true;
                }
            }
        }

        protected override void Create()
        {
            // Invalid geometry returns before anything is cleared, so the previous segments,
            // dimensions and Dirty state stay as they were.
            if (!IsValidGeometry())
            {
                return;
            }

            segments.Clear();
            dimensions.Clear();

            // Cleared before building so the rebuilt lists count as current. Any later property
            // change sets it again.
            Dirty = false;

            // 1) polyline
            var polyLine = new PolyLine();

            // The plate spans y from -0.5*Thickness to +0.5*Thickness and is centered on the
            // orientation line at y = 0.
            var halfThickness = 0.5f * Thickness;
            var bottomThickness = -0.5f*Thickness;

            // Both hold the same face midpoint. For example, Thickness 20 and Center 10 give 0, so
            // Face 2 makes line1 run from y = 1 down to y = -1.
            var topCenter = halfThickness - Center;
            var bottomCenter = halfThickness - Center;

            var line1 = new Line(new global::System.Drawing.PointF(0f, topCenter + 0.5f*Face),
                                 new global::System.Drawing.PointF(0f, bottomCenter - 0.5f*Face));

            // line3 leaves the face top at 90 degrees plus TopAngle, pointing up toward negative
            // x, and stops at the top surface. line4 leaves the face bottom downward the same way
            // and stops at the bottom surface.
            var line3 = Line.CreateLineYLimit(line1.Beginning, 0.5f*global::System.Math.PI + TopAngle, halfThickness);
            var line4 = Line.CreateLineYLimit(line1.End, 1.5f*global::System.Math.PI - BottomAngle, bottomThickness);

            // Both horizontal tails end at this common x, which lies HorizontalLineLength beyond
            // whichever bevel reaches farther toward negative x.
            float x = global::System.Math.Min(line3.End.X, line4.End.X) - HorizontalLineLength;

            var line6 = new Line(line3.End, new global::System.Drawing.PointF(x, line3.End.Y));
            var line7 = new Line(line4.End, new global::System.Drawing.PointF(x, line4.End.Y));


            // The outline runs from the top tail, down the top bevel, across the face and the
            // bottom bevel, to the bottom tail.
            polyLine.Vertices.Add(new Vertex(line6.End));
            polyLine.Vertices.Add(new Vertex(line3.End));
            polyLine.Vertices.Add(new Vertex(line3.Beginning));
            polyLine.Vertices.Add(new Vertex(line4.Beginning));
            polyLine.Vertices.Add(new Vertex(line4.End));
            polyLine.Vertices.Add(new Vertex(line7.End));
            segments.Add(polyLine);

            // 2) orientationline
            var orientationLine = new OrientationLine();
            orientationLine.Beginning = new global::System.Drawing.PointF(0f, 0f);
            orientationLine.End = new global::System.Drawing.PointF(x, 0);
            segments.Add(orientationLine);

            LabelPosition = new global::System.Drawing.PointF(0.7f*x, 0f);

            // Dimensions
            var dimension0 = new LineLengthDimension(line1);
            dimension0.Distance = DimensionFormat.faceDimensionDistance;
            dimension0.Above = false;
            dimensions.Add(dimension0);

            // The vertex is at the face top and the arms run to the point straight above it and to
            // the bevel end, so the arc shows TopAngle.
            var dimension1 = new AngularDimension(line3.Beginning,
                                                  new global::System.Drawing.PointF(line3.Beginning.X, line3.End.Y),
                                                  line3.End);
            dimension1.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;

            // The radius grows with the bevel length: a bevel of length 10 gives 16. Component
            // number 1 gets an extra thickness-based offset.
            dimension1.Radius = (1.1*line3.Length + 5.0);
            if (this.Number == 1)
            {
                dimension1.Radius += AdjustAngularDimension(Thickness);
            }

            dimensions.Add(dimension1);

            var dimension2 = new AngularDimension(line4.Beginning, line4.End,
                                                  new global::System.Drawing.PointF(line4.Beginning.X, line4.End.Y));

            dimension2.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
            dimension2.Radius = (1.1*line4.Length + 5.0);
            if (this.Number == 1)
            {
                dimension2.Radius += AdjustAngularDimension(Thickness);
            }

            dimensions.Add(dimension2);

            // thickness dimensions
            var dimension3 = new AlignedDimension();
            // Spans the full plate thickness at 90% of the way out to the tail end.
            dimension3.Point1 = new global::System.Drawing.PointF(0.9f*x, halfThickness);
            dimension3.Point2 = new global::System.Drawing.PointF(0.9f*x, bottomThickness);
            dimensions.Add(dimension3);

            var dimension4 = new AlignedDimension();
            // At 80% of the way out, this runs from the top surface to the face midpoint, so it
            // shows Center.
            dimension4.Point1 = new global::System.Drawing.PointF(0.8f*x, halfThickness);
            dimension4.Point2 = new global::System.Drawing.PointF(0.8f*x, topCenter);
            dimensions.Add(dimension4);
        }

        // ---------------- Validation ----------------------------------------------
        protected override bool IsValidGeometry()
        {
            // Rejects negative sizes. Zero values pass this check.
            if (Thickness < 0f || Face < 0f || Center < 0f)
            {
                return false;
            }

            if (Face > Thickness)
            {
                return false;
            }

            // The face must lie fully inside the plate. For example, Thickness 20, Face 4 and
            // Center 1 fail because 1 - 2 < 0.
            if (Center - 0.5*Face < 0 || Center + 0.5*Face > Thickness)
            {
                return false;
            }
            return true;
        }
    }
}
