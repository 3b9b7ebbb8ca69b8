/*
 * Builds the outline and dimensions of the DU component: a vertical face at x = 0, one arc curving
 * up and left from the face's top point, one curving down and left from its lower point, each
 * followed by a straight tangent line when it stops short of the plate edge, and horizontal edges
 * running left at y = ±Thickness/2. Each setter marks the geometry dirty when its value changes,
 * and the base class getters for Segments, Dimensions and LabelPosition then call Create. Create
 * checks IsValidGeometry and rebuilds the polyline, orientation line, label position and
 * dimensions from scratch. The plate is centred on y = 0, and Center is measured down from the top
 * edge to the middle of the face.
 */
namespace WPSMaker.Domain.JointDesign.Component {
    using System;

    using WPSMaker.Domain.JointDesign.Dimension;
    using WPSMaker.Domain.JointDesign.Segment;

    /// <summary>
    /// Represents a DU component.
    /// </summary>
    [Serializable]
    public class DUComponent : ThickComponent {
        /// <summary>
        /// Angle in radians that tilts the lower tangent line away from vertical; the bottom arc
        /// sweeps π/2 minus this value.
        /// </summary>
        private double bottomAngle;

        /// <summary>
        /// Radius of the arc that leaves the face's lower point.
        /// </summary>
        private float bottomRadius;

        /// <summary>
        /// Distance from the top edge down to the middle of the face; Create places the face at
        /// inset = top - center.
        /// </summary>
        private float center;

        /// <summary>
        /// Height of the vertical face at x = 0.
        /// </summary>
        private float face;

        /// <summary>
        /// Angle in radians that tilts the upper tangent line away from vertical; the top arc
        /// sweeps π/2 minus this value.
        /// </summary>
        private double topAngle;

        /// <summary>
        /// Radius of the arc that leaves the face's top point.
        /// </summary>
        private float topRadius;

        /// <summary>
        /// Initializes a new instance of the <see cref="DUComponent"/> class.
        /// </summary>
        public DUComponent() {
            Name = "DUComponent";
            Type = ComponentType.DU;
        }

        /// <summary>
        /// Gets or sets the bottom angle.
        /// </summary>
        /// <value>
        /// The bottom angle.
        /// </value>
        public double BottomAngle {
            get {
                return bottomAngle;
            }

            set {
                // Only a real change marks the geometry dirty, so assigning the same value does
                // not force a rebuild.
                if (bottomAngle != value) {
                    bottomAngle = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets the bottom radius.
        /// </summary>
        /// <value>
        /// The bottom radius.
        /// </value>
        public float BottomRadius {
            get {
                return bottomRadius;
            }

            set {
                if (bottomRadius != value) {
                    bottomRadius = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets the center.
        /// </summary>
        /// <value>
        /// The center.
        /// </value>
        public float Center {
            get {
                return center;
            }

            set {
                if (center != value) {
                    center = value;
                    Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets or sets the face.
        /// </summary>
        /// <value>
        /// The face.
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
        /// Gets or sets the top angle.
        /// </summary>
        /// <value>
        /// The top angle.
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
            // With invalid sizes the previous segments, dimensions and label position stay as they
            // were and Dirty stays set, so the next property read runs the check again.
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
            // Example: Thickness 20, Face 4 and Center 10 give top 10, bottom -10 and inset 0, so
            // the face runs from (0, 2) down to (0, -2).
            var inset = top - Center;
            var body = new Line(new System.Drawing.PointF(0, inset + 0.5f * Face), new System.Drawing.PointF(0, inset - 0.5f * Face));
            var topArc = new Arc();
            // The centre sits TopRadius above the face's top point and the arc starts straight
            // below the centre, so it begins exactly at that point; running clockwise to π +
            // TopAngle, it curves left and up.
            topArc.BeginningAngle = 3 * Math.PI / 2;
            topArc.EndAngle = Math.PI + TopAngle;
            topArc.Clockwise = true;
            topArc.Radius = TopRadius;
            topArc.Center = new System.Drawing.PointF(body.Beginning.X, body.Beginning.Y + TopRadius);

            bool topTransitionLine;
            System.Drawing.PointF topEnd;
            // If the arc ends below the top edge, a straight line tangent to its end (direction
            // EndAngle - π/2) carries the outline up to y = top; otherwise the arc is cut where it
            // meets the top edge and no extra line is used.
            if (topArc.End.Y < top) {
                topTransitionLine = true;
                topEnd = Line.CreateLineYLimit(topArc.End, topArc.EndAngle - (Math.PI / 2), top).End;
            } else {
                topTransitionLine = false;
                topArc.EndAngle = topArc.CalculateAngleYConstraint(top);
                topEnd = topArc.End;
            }

            var bottomArc = new Arc();
            // Mirror of the top arc: centred BottomRadius below the face's lower point, starting
            // straight above the centre and running counterclockwise to π - BottomAngle, so it
            // curves left and down.
            bottomArc.BeginningAngle = Math.PI / 2;
            bottomArc.EndAngle = Math.PI - BottomAngle;
            bottomArc.Clockwise = false;
            bottomArc.Radius = BottomRadius;
            bottomArc.Center = new System.Drawing.PointF(body.End.X, body.End.Y - BottomRadius);
            bool bottomTransitionLine;
            System.Drawing.PointF bottomEnd;
            if (bottomArc.End.Y > bottom) {
                bottomTransitionLine = true;
                bottomEnd = Line.CreateLineYLimit(bottomArc.End, (Math.PI / 2) + bottomArc.EndAngle, bottom).End;
            } else {
                bottomTransitionLine = false;
                bottomArc.EndAngle = bottomArc.CalculateAngleYConstraint(bottom);
                bottomEnd = bottomArc.End;
            }

            // Both horizontal edges end at the same x, HorizontalLineLength left of whichever end
            // reaches further left; ends at -8 and -6 with the default length 10 give x = -18.
            var x = Math.Min(topEnd.X, bottomEnd.X) - HorizontalLineLength;
            var topHorizontalLine = new Line(topEnd, new System.Drawing.PointF(x, top));
            var bottomHorizontalLine = new Line(bottomEnd, new System.Drawing.PointF(x, bottom));
            // Vertices run from the left end of the top edge round the groove to the left end of
            // the bottom edge; the corner at topEnd is added only with a transition line, because
            // without one it equals topArc.End.
            polyline.Vertices.Add(new Vertex(topHorizontalLine.End, 0));
            if (topTransitionLine) {
                polyline.Vertices.Add(new Vertex(topHorizontalLine.Beginning, 0));
            }

            // The bulge is tan(θ/4) of the swept angle θ; the sign of the difference follows the
            // clockwise direction of the arc.
            polyline.Vertices.Add(new Vertex(topArc.End, Math.Tan((topArc.BeginningAngle - topArc.EndAngle) / 4)));
            polyline.Vertices.Add(new Vertex(body.Beginning, 0));
            // This segment runs from the face's lower point along the bottom arc in the arc's own
            // counterclockwise direction, so EndAngle - BeginningAngle is the positive sweep;
            // BottomAngle π/6 gives sweep π/3 and bulge tan(π/12) ≈ 0.27.
            polyline.Vertices.Add(new Vertex(body.End, Math.Tan((bottomArc.EndAngle - bottomArc.BeginningAngle) / 4)));
            polyline.Vertices.Add(new Vertex(bottomArc.End, 0));
            if (bottomTransitionLine) {
                polyline.Vertices.Add(new Vertex(bottomHorizontalLine.Beginning, 0));
            }

            polyline.Vertices.Add(new Vertex(bottomHorizontalLine.End, 0));
            segments.Add(polyline);
            // The orientation line lies on the centre line y = 0 from the origin to x; the label
            // and the vertical dimensions are placed at fixed fractions of x, to the left of the
            // groove.
            var orientationLine = new OrientationLine();
            orientationLine.Beginning = new System.Drawing.PointF(0, 0);
            orientationLine.End = new System.Drawing.PointF(x, 0);
            segments.Add(orientationLine);
            this.LabelPosition = new System.Drawing.PointF(0.7f * x, 0);
            var lineLengthDimension = new LineLengthDimension(body);
            lineLengthDimension.Distance = DimensionFormat.faceDimensionDistance;
            lineLengthDimension.Above = false;
            dimensions.Add(lineLengthDimension);
            var arcRadiusDimension = new ArcRadiusDimension(topArc);
            dimensions.Add(arcRadiusDimension);
            ArcRadiusDimension arcRadiusDimension2;
            AlignedDimension alignedDimension;
            AlignedDimension alignedDimension2;
            if (topTransitionLine) {
                var line = Line.CreateLineYLimit(topArc.End, topArc.EndAngle - (Math.PI / 2), top);
                // The angle is measured at the arc end between a vertical reference up to the top
                // edge and the tangent line, which shows the tilt set by TopAngle.
                var angularDimension = new AngularDimension(line.Beginning, new System.Drawing.PointF(line.Beginning.X, top), line.End);
                // The radius grows with the tangent line: length 10 gives 16; component number 1
                // also gains 0.2 × max(Thickness, 5), so Thickness 20 adds 4.
                angularDimension.Radius = 1.1 * line.Length + 5;
                if (this.Number == 1) {
                    angularDimension.Radius += AdjustAngularDimension(this.Thickness);
                }

                angularDimension.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
                dimensions.Add(angularDimension);
            }

            arcRadiusDimension2 = new ArcRadiusDimension(bottomArc);
            dimensions.Add(arcRadiusDimension2);
            if (bottomTransitionLine) {
                var line = Line.CreateLineYLimit(bottomArc.End, (Math.PI / 2) + bottomArc.EndAngle, bottom);
                // Same as the top case, with the vertical reference on the bottom edge and the two
                // legs passed in the opposite order.
                var angularDimension = new AngularDimension(line.Beginning, line.End, new System.Drawing.PointF(line.Beginning.X, bottom));
                angularDimension.Radius = 1.1 * line.Length + 5;
                if (this.Number == 1) {
                    angularDimension.Radius += AdjustAngularDimension(this.Thickness);
                }

                angularDimension.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;
                dimensions.Add(angularDimension);
            }

            alignedDimension = new AlignedDimension();
            // Total plate thickness, measured between the top and bottom edges at 0.9 × x.
            alignedDimension.Point1 = new System.Drawing.PointF(0.9f * x, top);
            alignedDimension.Point2 = new System.Drawing.PointF(0.9f * x, bottom);
            dimensions.Add(alignedDimension);

            alignedDimension2 = new AlignedDimension();
            // Distance from the top edge to the middle of the face, which equals Center, at 0.8 ×
            // x.
            alignedDimension2.Point1 = new System.Drawing.PointF(0.8f * x, top);
            alignedDimension2.Point2 = new System.Drawing.PointF(0.8f * x, inset);
            dimensions.Add(alignedDimension2);
        }

        /// <summary>
        /// Determines whether the geometry is valid.
        /// </summary>
        /// <returns><c>true</c> if the geometry is valid; otherwise, <c>false</c>.</returns>
        protected override bool IsValidGeometry() {
            // Negative sizes are refused; zero values pass every check.
            if ((Thickness < 0) || (Face < 0) || (Center < 0)) {
                return false;
            }

            if (Face > Thickness) {
                return false;
            }

            // Refuses a face reaching past an edge: Thickness 10, Face 4 and Center 1 give 1 - 2 <
            // 0, so the face would rise above the top.
            if (Center - (0.5 * Face) < 0 || Center + (0.5 * Face) > Thickness) {
                return false;
            }

            return true;
        }
    }
}
