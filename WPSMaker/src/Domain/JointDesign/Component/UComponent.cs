/*
 * Builds the outline and dimensions of the U component: a vertical face standing on the bottom
 * edge at x = 0, one arc curving up and left from the face's top point, an optional straight
 * tangent line to the top edge, and horizontal edges running left at y = ±Thickness/2. Property
 * setters mark the geometry dirty when a value changes, and the base class getters then call
 * Create, which validates the sizes and rebuilds every segment and dimension from scratch.
 */
namespace WPSMaker.Domain.JointDesign.Component {
    using System;

    using WPSMaker.Domain.JointDesign.Dimension;
    using WPSMaker.Domain.JointDesign.Segment;

    /// <summary>
    /// Represents a U component.
    /// </summary>
    [Serializable]
    public class UComponent : ThickComponent {
        /// <summary>
        /// Height of the vertical face, measured up from the bottom edge.
        /// </summary>
        private float face;

        /// <summary>
        /// Angle in radians tilting the top tangent line away from vertical; the arc sweeps π/2
        /// minus this value.
        /// </summary>
        private double topAngle;

        private float topRadius;

        /// <summary>
        /// Initializes a new instance of the <see cref="UComponent"/> class.
        /// </summary>
        public UComponent() {
            Name = "UComponent";
            Type = ComponentType.U;
        }

        /// <summary>
        /// Gets or sets the flange face.
        /// </summary>
        /// <value>
        /// The flange face.
        /// </value>
        public float Face {
            get {
                return face;
            }

            set {
                if (face != value) {
                    face = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets the angle of the top.
        /// </summary>
        /// <value>
        /// The angle of the top.
        /// </value>
        public double TopAngle {
            get {
                return topAngle;
            }

            set {
                if (topAngle != value) {
                    topAngle = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets the top radius.
        /// </summary>
        /// <value>
        /// The top radius.
        /// </value>
        public float TopRadius {
            get {
                return topRadius;
            }

            set {
                if (topRadius != value) {
                    topRadius = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Creates the segments and dimensions.
        /// </summary>
        protected override void Create() {
            // With invalid sizes the previous segments and dimensions stay in place and Dirty
            // stays true, so the next read checks again.
            if (!IsValidGeometry()) {
                return;
            }

            segments.Clear();
            dimensions.Clear();
            // Dirty is cleared before the build, so a read of Segments, Dimensions or
            // LabelPosition during it would not call Create again.
            Dirty = false;
            var polyline = new PolyLine();
            var top = 0.5f * Thickness;
            var bottom = -0.5f * Thickness;
            // Example: Thickness 20 and Face 4 give top 10, bottom -10 and a face from (0, -6)
            // down to (0, -10).
            var body = new Line(new System.Drawing.PointF(0, bottom + Face), new System.Drawing.PointF(0, bottom));
            var topArc = new Arc();
            topArc.BeginningAngle = 3 * Math.PI / 2;
            topArc.EndAngle = Math.PI + TopAngle;
            topArc.Clockwise = true;
            topArc.Radius = TopRadius;
            // Centred TopRadius above the face's top point and starting straight below the centre,
            // the arc begins exactly at that point and runs clockwise to π + TopAngle.
            topArc.Center = new System.Drawing.PointF(body.Beginning.X, body.Beginning.Y + TopRadius);

            bool topTransitionLine;
            System.Drawing.PointF topEnd;
            // If the arc ends below the top edge, a line tangent to its end carries the outline up
            // to y = top; otherwise the arc is cut where it meets the top edge.
            if (topArc.End.Y < top) {
                topTransitionLine = true;
                topEnd = Line.CreateLineYLimit(topArc.End, topArc.EndAngle - (Math.PI / 2), top).End;
            } else {
                topTransitionLine = false;
                topArc.EndAngle = topArc.CalculateAngleYConstraint(top);
                topEnd = topArc.End;
            }

            // Both horizontal edges end HorizontalLineLength left of the top end; topEnd.X = -8
            // with the default length 10 gives x = -18.
            var x = topEnd.X - HorizontalLineLength;
            var topHorizontalLine = new Line(topEnd, new System.Drawing.PointF(x, top));
            // There is no bottom arc: the bottom edge starts at the face's lower point, which is
            // also the bottom corner of the outline.
            var bottomHorizontalLine = new Line(body.End, new System.Drawing.PointF(x, bottom));
            polyline.Vertices.Add(new Vertex(topHorizontalLine.End, 0));
            // topEnd differs from topArc.End only when a transition line exists, so only then is
            // it a separate vertex.
            if (topTransitionLine) {
                polyline.Vertices.Add(new Vertex(topHorizontalLine.Beginning, 0));
            }

            // The bulge, the tangent of a quarter of the swept angle, gives the arc between the top
            // end of the groove and the top of the face.
            polyline.Vertices.Add(new Vertex(topArc.End, Math.Tan((topArc.BeginningAngle - topArc.EndAngle) / 4)));
            polyline.Vertices.Add(new Vertex(body.Beginning, 0));
            polyline.Vertices.Add(new Vertex(body.End, 0));
            polyline.Vertices.Add(new Vertex(bottomHorizontalLine.End, 0));
            segments.Add(polyline);
            var orientationLine = new OrientationLine();
            orientationLine.Beginning = new System.Drawing.PointF(0, 0);
            orientationLine.End = new System.Drawing.PointF(x, 0);
            segments.Add(orientationLine);
            // The label sits on the centre line y = 0 at 0.7 × x, between the groove and the left
            // end.
            this.LabelPosition = new System.Drawing.PointF(0.7f * x, 0);
            var lineLengthDimension = new LineLengthDimension(body);
            lineLengthDimension.Distance = DimensionFormat.faceDimensionDistance;
            lineLengthDimension.Above = false;
            dimensions.Add(lineLengthDimension);
            var arcRadiusDimension = new ArcRadiusDimension(topArc);
            dimensions.Add(arcRadiusDimension);
            if (topTransitionLine) {
                var line = Line.CreateLineYLimit(topArc.End, topArc.EndAngle - (Math.PI / 2), top);
                var angularDimension = new AngularDimension(line.Beginning, new System.Drawing.PointF(line.Beginning.X, top), line.End);
                angularDimension.Radius = 1.1 * line.Length + 5;
                if (this.Number == 1) {
                    angularDimension.Radius += AdjustAngularDimension(this.Thickness);
                }

                angularDimension.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
                dimensions.Add(angularDimension);
            }

            // Total plate thickness, measured between the top and bottom edges at 0.9 × x.
            var alignedDimension = new AlignedDimension();
            alignedDimension.Point1 = new System.Drawing.PointF(0.9f * x, top);
            alignedDimension.Point2 = new System.Drawing.PointF(0.9f * x, bottom);
            dimensions.Add(alignedDimension);
        }

        /// <summary>
        /// Determines whether the geometry is valid.
        /// </summary>
        /// <returns><c>true</c> if the geometry is valid; otherwise, <c>false</c>.</returns>
        protected override bool IsValidGeometry() {
            // Negative sizes and a face taller than the plate are refused; zero values pass.
            if ((Thickness < 0) || (Face < 0)) {
                return false;
            }

            if (Face > Thickness) {
                return false;
            }

            return true;
        }
    }
}
