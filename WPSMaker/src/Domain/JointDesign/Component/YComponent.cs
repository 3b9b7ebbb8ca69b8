/*
 * Builds the outline and dimensions of the Y component: a vertical face standing on the bottom
 * edge at x = 0, a straight side line from the face's top point to the top edge tilted by
 * TopAngle, and horizontal edges running left at y = ±Thickness/2. Property setters mark the
 * geometry dirty when a value changes, and the base class getters then call Create, which
 * validates the sizes and rebuilds all segments and dimensions.
 */
namespace WPSMaker.Domain.JointDesign.Component {
    using System;

    using WPSMaker.Domain.JointDesign.Dimension;
    using WPSMaker.Domain.JointDesign.Segment;

    /// <summary>
    /// Represents a Y component.
    /// </summary>
    [Serializable]
    public class YComponent : ThickComponent {
        /// <summary>
        /// Height of the vertical face, measured up from the bottom edge.
        /// </summary>
        private float face;

        /// <summary>
        /// Angle in radians between the side line and vertical.
        /// </summary>
        private double topAngle;

        /// <summary>
        /// Initializes a new instance of the <see cref="YComponent"/> class.
        /// </summary>
        public YComponent() {
            Name = "YComponent";
            Type = ComponentType.Y;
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
            var polyLine = new PolyLine();
            var top = 0.5f * Thickness;
            var bottom = -0.5f * Thickness;
            // Example: Thickness 20 and Face 4 give a face from (0, -6) to (0, -10); with topAngle
            // 0 the side line runs straight up from (0, -6) to (0, 10), and the default
            // HorizontalLineLength 10 gives x = -10.
            var body = new Line(new System.Drawing.PointF(0, bottom + Face), new System.Drawing.PointF(0, bottom));
            // The side line leaves the face's top point at π/2 + topAngle, tilted left of vertical
            // by topAngle, and is limited at y = top.
            var topSideLine =
                Line.CreateLineYLimit(
                    body.Beginning,
                    Math.PI / 2 + topAngle,
                    top);
            var x = topSideLine.End.X - HorizontalLineLength;
            var topHorizontalLine = new Line(topSideLine.End, new System.Drawing.PointF(x, top));
            var bottomHorizontalLine = new Line(body.End, new System.Drawing.PointF(x, bottom));
            // Every vertex has bulge 0, so the outline is made only of straight segments, traced
            // from the left end of the top edge down through the side line and face to the left
            // end of the bottom edge.
            polyLine.Vertices.Add(new Vertex(topHorizontalLine.End, 0));
            polyLine.Vertices.Add(new Vertex(topSideLine.End, 0));
            polyLine.Vertices.Add(new Vertex(topSideLine.Beginning, 0));
            polyLine.Vertices.Add(new Vertex(body.Beginning, 0));
            polyLine.Vertices.Add(new Vertex(body.End, 0));
            polyLine.Vertices.Add(new Vertex(bottomHorizontalLine.End, 0));
            this.segments.Add(polyLine);

            // The orientation line lies on the centre line y = 0 from the origin to x.
            var orientationLine = new OrientationLine();
            orientationLine.Beginning = new System.Drawing.PointF(0, 0);
            orientationLine.End = new System.Drawing.PointF(x, 0);

            this.segments.Add(orientationLine);

            this.LabelPosition = new System.Drawing.PointF(0.7f * x, 0);

            var lineLengthDimension = new LineLengthDimension(body);
            lineLengthDimension.Distance = DimensionFormat.faceDimensionDistance;
            lineLengthDimension.Above = false;
            this.dimensions.Add(lineLengthDimension);
            // Measured at the face's top point between a vertical reference up to the side line's
            // end height and the side line itself, so it shows topAngle.
            var angularDimension = new AngularDimension(
                topSideLine.Beginning,
                new System.Drawing.PointF(topSideLine.Beginning.X, topSideLine.End.Y),
                topSideLine.End);
            angularDimension.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
            // Radius is 1.1 × side length + 5: a side length of 16 gives 22.6; component number 1
            // also gains 0.2 × max(Thickness, 5).
            angularDimension.Radius = 1.1 * topSideLine.Length + 5;
            if (this.Number == 1) {
                angularDimension.Radius += AdjustAngularDimension(this.Thickness);
            }

            this.dimensions.Add(angularDimension);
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
