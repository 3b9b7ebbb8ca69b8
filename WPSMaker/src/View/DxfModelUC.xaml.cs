/*
 * Draws a DXF model or a bitmap onto a drawing canvas, and weld buildup segments onto a separate
 * segment canvas; both canvases share one preview transform. A change of drawing rebuilds the
 * drawing canvas from scratch. A change of rotation or scaling only swaps the transform. A change
 * of the segment list or edit mode drops any half-entered segment or drag and redraws the overlay.
 * DXF entities are walked recursively through block inserts, each mapped by a single matrix from
 * drawing units to canvas units and emitted as WPF paths and text blocks. Mouse edits never change
 * the bound list in place: each builds a copy and sets it back through the two-way property.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using WPSMaker.Domain;
using WPSMaker.Util;
using WW.Cad.Drawing;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Cad.Model.Tables;
using WW.Math;

namespace WPSMaker.View
{
    /// <summary>
    /// Shows a DXF model, or else a bitmap, fitted to a square canvas of CanvasExtent units and
    /// turned and scaled about its centre; with ShowWeldBuildup the weld buildup segments are drawn
    /// over it in canvas units, and in the edit modes the mouse adds, removes or moves them.
    /// </summary>
    public partial class DxfModelUC : UserControl
    {
        /// <summary>
        /// Side of the square the DXF model is fitted into and the bitmap is stretched over;
        /// DrawDxf puts the model's centre at half this value on both axes.
        /// </summary>
        private const double CanvasExtent = 200;
        /// <summary>
        /// Click tolerance in segment canvas units. A handle closer than this is grabbed in Modify
        /// mode. In Remove mode, a click this close to a segment's path or label point removes it;
        /// the pen there is twice this wide, so its half width equals the tolerance.
        /// </summary>
        private const double PickDistance = 6;
        /// <summary>
        /// Caps how deep inserts may nest, so a block that inserts itself, directly or through
        /// others, stops recursing here.
        /// </summary>
        private const int MaxBlockDepth = 32;

        /// <summary>
        /// Both drawing properties lead to a full redraw; when both are set, the DXF model is drawn
        /// and the bitmap is ignored.
        /// </summary>
        public static readonly DependencyProperty DrawingDxfProperty = DependencyProperty.Register(
            "DrawingDxf", typeof(DxfModel), typeof(DxfModelUC), new PropertyMetadata(null, OnDrawingChanged));

        public static readonly DependencyProperty DrawingBmpProperty = DependencyProperty.Register(
            "DrawingBmp", typeof(System.Drawing.Bitmap), typeof(DxfModelUC), new PropertyMetadata(null, OnDrawingChanged));

        /// <summary>
        /// Rotation and scaling only rebuild the render transform, and the drawn content is kept.
        /// </summary>
        public static readonly DependencyProperty PreviewRotationProperty = DependencyProperty.Register(
            "PreviewRotation", typeof(double), typeof(DxfModelUC), new PropertyMetadata(0.0, OnPreviewChanged));

        public static readonly DependencyProperty PreviewScalingProperty = DependencyProperty.Register(
            "PreviewScaling", typeof(double), typeof(DxfModelUC), new PropertyMetadata(1.0, OnPreviewChanged));

        /// <summary>
        /// Binds two-way by default, so the new lists the mouse handlers set reach the bound source
        /// without an explicit binding mode.
        /// </summary>
        public static readonly DependencyProperty WBSegmentsProperty = DependencyProperty.Register(
            "WBSegments", typeof(List<WeldBuildupSegment>), typeof(DxfModelUC),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSegmentsChanged));

        /// <summary>
        /// Uses the same change handler as the segments, so switching mode also drops clicked
        /// points and any drag in progress.
        /// </summary>
        public static readonly DependencyProperty WBEditModeProperty = DependencyProperty.Register(
            "WBEditMode", typeof(WeldBuildupUCEditMode), typeof(DxfModelUC),
            new PropertyMetadata(WeldBuildupUCEditMode.None, OnSegmentsChanged));

        /// <summary>
        /// On by default, so a DXF model is fitted to the canvas unless a caller switches fitting
        /// off.
        /// </summary>
        private bool autoFit = true;
        private bool showWeldBuildup;
        // Points clicked so far for the segment being added.
        private readonly List<Point> pendingPoints = new List<Point>();
        // The segment and point index being dragged in Modify mode, and the moved points.
        private int dragSegment = -1;
        /// <summary>
        /// Index 0, 1 or 2 into dragPoints: start, label point and end, in the order GetPoints
        /// returns them.
        /// </summary>
        private int dragPoint;
        /// <summary>
        /// The GetPoints array of the grabbed segment. It is changed in place while dragging and
        /// only turned into a new segment when the button is released.
        /// </summary>
        private Point[] dragPoints;

        public DxfModelUC()
        {
            InitializeComponent();
            // Property defaults do not raise change callbacks, so the first transform (scale 1, no
            // rotation) is applied here.
            UpdatePreviewTransform();
        }

        public DxfModel DrawingDxf
        {
            get { return (DxfModel)GetValue(DrawingDxfProperty); }
            set { SetValue(DrawingDxfProperty, value); }
        }

        public System.Drawing.Bitmap DrawingBmp
        {
            get { return (System.Drawing.Bitmap)GetValue(DrawingBmpProperty); }
            set { SetValue(DrawingBmpProperty, value); }
        }

        /// <summary>Counterclockwise, in radians.</summary>
        public double PreviewRotation
        {
            get { return (double)GetValue(PreviewRotationProperty); }
            set { SetValue(PreviewRotationProperty, value); }
        }

        public double PreviewScaling
        {
            get { return (double)GetValue(PreviewScalingProperty); }
            set { SetValue(PreviewScalingProperty, value); }
        }

        /// <summary>Edits replace the list, so a binding hands the new list back.</summary>
        public List<WeldBuildupSegment> WBSegments
        {
            get { return (List<WeldBuildupSegment>)GetValue(WBSegmentsProperty); }
            set { SetValue(WBSegmentsProperty, value); }
        }

        public WeldBuildupUCEditMode WBEditMode
        {
            get { return (WeldBuildupUCEditMode)GetValue(WBEditModeProperty); }
            set { SetValue(WBEditModeProperty, value); }
        }

        /// <summary>Fits the DXF model's bounds to the canvas; otherwise one drawing unit is one canvas unit.</summary>
        public bool AutoFit
        {
            get { return autoFit; }
            set
            {
                autoFit = value;
                // Redraws at once, so the new fitting shows without another property change.
                Redraw();
            }
        }

        /// <summary>The mouse wheel zooms the view about the pointer.</summary>
        public bool NavigationActivated { get; set; }

        public bool ShowWeldBuildup
        {
            get { return showWeldBuildup; }
            set
            {
                showWeldBuildup = value;
                // Draws or clears the overlay to match the new flag.
                RedrawSegments();
            }
        }

        /// <summary>The logical size of the canvas the drawing is fitted to.</summary>
        public Point GetCanvasSize()
        {
            // Uses Root's set Width and Height, not its rendered size, so the transforms on Root
            // and its canvases do not change the result.
            return new Point(Root.Width, Root.Height);
        }

        private static void OnDrawingChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((DxfModelUC)d).Redraw();
        }

        private static void OnPreviewChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((DxfModelUC)d).UpdatePreviewTransform();
        }

        private static void OnSegmentsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var uc = (DxfModelUC)d;
            // The old clicked points and drag indices refer to the previous list or mode, so they
            // are dropped. This also runs when the mouse handlers themselves set a new list.
            uc.pendingPoints.Clear();
            uc.dragSegment = -1;
            uc.RedrawSegments();
        }

        private void UpdatePreviewTransform()
        {
            var transform = new TransformGroup();
            // The scaling is uniform, so its order relative to the rotation does not change the
            // result.
            transform.Children.Add(new ScaleTransform(PreviewScaling, PreviewScaling));
            // WPF turns clockwise on the screen.
            transform.Children.Add(new RotateTransform(-PreviewRotation * 180 / Math.PI));
            // One shared transform keeps the segments in place over the drawing under any rotation
            // or scaling.
            DrawingCanvas.RenderTransform = SegmentCanvas.RenderTransform = transform;
        }

        #region Drawing

        private void Redraw()
        {
            // Nothing is cached: every redraw rebuilds all children from the current drawing.
            DrawingCanvas.Children.Clear();
            if (DrawingDxf != null)
            {
                DrawDxf(DrawingDxf);
            }
            else if (DrawingBmp != null)
            {
                // The bitmap keeps its aspect ratio inside the CanvasExtent square, and AutoFit
                // does not apply to it.
                DrawingCanvas.Children.Add(new Image
                {
                    Source = ImageUtil.ConvertFromBitmap(DrawingBmp),
                    Width = CanvasExtent,
                    Height = CanvasExtent,
                    Stretch = Stretch.Uniform
                });
            }
        }

        private void DrawDxf(DxfModel model)
        {
            var boundsCalculator = new BoundsCalculator();
            // The bounds cover all of the model's entities, so the whole model is fitted, not a
            // single entity.
            boundsCalculator.GetBounds(model);
            Point3D c1 = boundsCalculator.Bounds.Corner1;
            Point3D c2 = boundsCalculator.Bounds.Corner2;
            // The larger side decides the factor, so the aspect ratio is kept. For example, a
            // model 400 wide and 100 tall gets the factor 200 / 400 = 0.5 and fills 200 by 50
            // canvas units.
            double size = Math.Max(c2.X - c1.X, c2.Y - c1.Y);
            // An empty model, or one with zero extent, gives size 0; the factor then stays 1
            // instead of dividing by zero.
            double factor = AutoFit && size > 0 ? CanvasExtent / size : 1;

            // Drawing units (y up) to canvas units (y down), the bounds' centre on the canvas centre.
            var m = new Matrix();
            m.Translate(-(c1.X + c2.X) / 2, -(c1.Y + c2.Y) / 2);
            m.Scale(factor, -factor);
            // Matrix.Translate and Scale append, so the steps apply in the written order. With
            // bounds (0,0) to (400,100), the point (400,100) becomes (200,50) after centring,
            // (100,-25) after scaling by 0.5 and -0.5, and (200,75) on the canvas. The model's
            // bottom edge lands at y 125, so the band is centred at 100.
            m.Translate(CanvasExtent / 2, CanvasExtent / 2);

            foreach (DxfEntity entity in model.Entities)
            {
                // At top level, ByBlock resolves to 25, the same fallback used for any unresolved
                // weight. The nesting depth starts at 0.
                DrawEntity(model, entity, m, 25, 0);
            }
        }

        /// <param name="blockLineWeight">The line weight ByBlock stands for.</param>
        private void DrawEntity(DxfModel model, DxfEntity entity, Matrix m, short blockLineWeight, int depth)
        {
            short lineWeight = entity.LineWeight;
            // -1 is ByLayer: the layer's weight is taken, or -3 (default) when the entity has no
            // layer.
            if (lineWeight == -1)
            {
                lineWeight = entity.Layer != null ? entity.Layer.LineWeight : (short)-3;
            }
            // -2 is ByBlock: it becomes the weight of the enclosing insert. A layer that itself
            // says ByBlock is resolved here as well, because this check follows the layer lookup.
            if (lineWeight == -2)
            {
                lineWeight = blockLineWeight;
            }
            // Any weight still negative falls back to 25. In canvas units that is max(25, 10) / 50
            // = 0.5; weights under 10 all draw 0.2 thick, whatever the fit factor.
            if (lineWeight < 0)
            {
                lineWeight = 25;
            }
            // Hundredths of a millimetre to canvas units.
            double thickness = Math.Max((int)lineWeight, 10) / 50.0;
            // Dash lengths are in drawing units; Stroke turns them into multiples of the stroke
            // thickness.
            double[] dashes = entity.LineType != null ? entity.LineType.Lengths : null;

            var line = entity as DxfLine;
            if (line != null)
            {
                Stroke(m, thickness, dashes, false, P(line.Start), P(line.End));
                return;
            }

            var polyline = entity as DxfLwPolyline;
            if (polyline != null)
            {
                var points = new List<Point>();
                int count = polyline.Vertices.Count;
                for (int i = 0; i < count; i++)
                {
                    Point p1 = new Point(polyline.Vertices[i].Position.X, polyline.Vertices[i].Position.Y);
                    points.Add(p1);
                    // The last vertex has a following segment only when the polyline is closed; (i
                    // + 1) % count then wraps to vertex 0, so a closing bulge is drawn too.
                    if (i + 1 < count || polyline.Closed)
                    {
                        var next = polyline.Vertices[(i + 1) % count].Position;
                        AddBulge(points, p1, new Point(next.X, next.Y), polyline.Vertices[i].Bulge);
                    }
                }
                // The closed flag lets the figure draw its own closing edge after the closing
                // bulge's points.
                Stroke(m, thickness, dashes, polyline.Closed, points.ToArray());
                return;
            }

            var arc = entity as DxfArc;
            if (arc != null)
            {
                // The arc runs counterclockwise from start to end. Start 350° and end 10° give
                // -340°, normalised to 20°. Equal angles give 0, which is drawn as a full circle.
                double sweep = Normalize(arc.EndAngle - arc.StartAngle);
                Stroke(m, thickness, dashes, false, ArcPoints(P(arc.Center), arc.Radius, arc.StartAngle, sweep == 0 ? 2 * Math.PI : sweep));
                return;
            }

            var circle = entity as DxfCircle;
            if (circle != null)
            {
                Stroke(m, thickness, dashes, true, ArcPoints(P(circle.Center), circle.Radius, 0, 2 * Math.PI));
                return;
            }

            var text = entity as DxfText;
            if (text != null)
            {
                DrawDxfText(m, text);
                return;
            }

            var mtext = entity as DxfMText;
            if (mtext != null)
            {
                // AttachmentPoint values 1 to 9 map to columns and rows 0 to 2, which become the
                // alignment fractions 0, 0.5 and 1. For example, 5 gives column 1 and row 1, so
                // the text is centred on the point.
                int column = ((int)mtext.AttachmentPoint - 1) % 3;
                int row = ((int)mtext.AttachmentPoint - 1) / 3;
                // Only the \P paragraph break is turned into a line break; other MText codes stay
                // in the text as they are.
                string content = (mtext.Text ?? string.Empty).Replace("\\P", "\n");
                Text(m, content, P(mtext.InsertionPoint), mtext.Height, 0, column / 2.0, row / 2.0);
                return;
            }

            var leader = entity as DxfLeader;
            // A leader with fewer than two vertices matches none of the later checks and draws
            // nothing.
            if (leader != null && leader.Vertices.Count > 1)
            {
                Point[] points = leader.Vertices.Select(P).ToArray();
                Stroke(m, thickness, dashes, false, points);
                // The arrow tip sits on the first vertex, with its base toward the second; the
                // size comes from the model's default dimension style.
                Arrow(m, points[0], points[1] - points[0], model.DefaultDimensionStyle.ArrowSize);
                return;
            }

            var insert = entity as DxfInsert;
            if (insert != null)
            {
                // An insert without a block, or one nested past MaxBlockDepth, draws nothing.
                if (insert.Block != null && depth < MaxBlockDepth)
                {
                    // Block units: the base point to the origin, scaled, turned, moved to the insertion point.
                    var inner = new Matrix();
                    // Maps block coordinates into the coordinates of the entity holding the
                    // insert: the base point goes to the origin, then the result is scaled, turned
                    // (radians to degrees), and moved to the insertion point.
                    inner.Translate(-insert.Block.BasePoint.X, -insert.Block.BasePoint.Y);
                    inner.Scale(insert.ScaleFactor.X, insert.ScaleFactor.Y);
                    inner.Rotate(insert.Rotation * 180 / Math.PI);
                    inner.Translate(insert.InsertionPoint.X, insert.InsertionPoint.Y);
                    foreach (DxfEntity child in insert.Block.Entities)
                    {
                        // inner * m applies inner first and then m, so child entities go from
                        // block units through the insert's placement to canvas units. The insert's
                        // resolved weight is handed down as the ByBlock weight.
                        DrawEntity(model, child, inner * m, lineWeight, depth + 1);
                    }
                }
                return;
            }

            var dimension = entity as DxfDimension;
            if (dimension != null)
            {
                // Entity types not handled above draw nothing.
                DrawDimension(m, dimension, thickness);
            }
        }

        private void DrawDxfText(Matrix m, DxfText text)
        {
            // alignY 0.8 puts the anchor four fifths down the text block, near where a single
            // line's baseline falls; the second alignment point is the default anchor.
            double alignX = 0, alignY = 0.8, angle = text.Rotation;
            Point anchor = P(text.AlignmentPoint2);
            switch (text.HorizontalAlignment)
            {
                case TextHorizontalAlignment.Aligned:
                case TextHorizontalAlignment.Fit:
                    // Aligned and Fit text starts at the first point and runs toward the second,
                    // so the angle is taken from those two points and the left-aligned default is
                    // kept.
                    anchor = P(text.AlignmentPoint1);
                    Vector along = P(text.AlignmentPoint2) - anchor;
                    angle = Math.Atan2(along.Y, along.X);
                    break;
                case TextHorizontalAlignment.Center:
                    alignX = 0.5;
                    break;
                case TextHorizontalAlignment.Middle:
                    alignX = 0.5;
                    alignY = 0.5;
                    break;
                case TextHorizontalAlignment.Right:
                    alignX = 1;
                    break;
                default:
                    // Left-aligned text uses the first point only on the baseline; any other
                    // vertical alignment keeps the second point.
                    if (text.VerticalAlignment == TextVerticalAlignment.Baseline)
                    {
                        anchor = P(text.AlignmentPoint1);
                    }
                    break;
            }
            // Vertical alignment overrides the alignY chosen above, including the Middle case;
            // Bottom and Baseline keep the earlier value.
            if (text.VerticalAlignment == TextVerticalAlignment.Middle)
            {
                alignY = 0.5;
            }
            else if (text.VerticalAlignment == TextVerticalAlignment.Top)
            {
                alignY = 0;
            }
            Text(m, text.Text, anchor, text.Height, angle, alignX, alignY);
        }

        /// <summary>Aligned, angular and radius dimensions, drawn from their definition points.</summary>
        private void DrawDimension(Matrix m, DxfDimension dimension, double thickness)
        {
            DxfDimensionStyle style = dimension.DimensionStyle;
            double h = style.TextHeight;
            double arrow = style.ArrowSize;

            var aligned = dimension as DxfDimension.Aligned;
            if (aligned != null)
            {
                Point p1 = P(aligned.ExtensionLine1StartPoint), p2 = P(aligned.ExtensionLine2StartPoint);
                double length = (p2 - p1).Length;
                // Coincident extension points would divide by zero, so the direction then falls
                // back to the x axis.
                Vector dir = length > 1e-12 ? (p2 - p1) / length : new Vector(1, 0);
                var normal = new Vector(-dir.Y, dir.X);
                // WPF's Vector * Vector is the dot product, so offset is the signed distance of
                // the dimension line from p1 along the normal. Example: p1 (0,0), p2 (10,0) and
                // location (5,3) give the normal (0,1), offset 3, q1 (0,3), q2 (10,3) and a length
                // of 10.
                double offset = (P(aligned.DimensionLineLocation) - p1) * normal;
                Point q1 = p1 + normal * offset, q2 = p2 + normal * offset;
                double sign = offset >= 0 ? 1 : -1;
                foreach (Point p in new[] { p1, p2 })
                {
                    // Each extension line starts a gap from the measured point (a quarter arrow
                    // size, or less when the dimension line is nearer) and ends half an arrow
                    // beyond the dimension line. With arrow size 1 in the example, it runs from
                    // (0,0.25) to (0,3.5).
                    Stroke(m, thickness, null, false, p + normal * sign * Math.Min(arrow / 4, Math.Abs(offset)), p + normal * (offset + sign * arrow / 2));
                }
                Stroke(m, thickness, null, false, q1, q2);
                // The arrow tips sit at both ends of the dimension line, with their bases toward
                // its middle.
                Arrow(m, q1, dir, arrow);
                Arrow(m, q2, -dir, arrow);
                // The length is rounded as the style says and set above the line's middle, turned
                // so it reads upright.
                TextAbove(m, FormatNumber(style, length, true), q1 + (q2 - q1) / 2, Math.Atan2(dir.Y, dir.X), h);
                return;
            }

            var angular = dimension as DxfDimension.Angular3Point;
            if (angular != null)
            {
                Point center = P(angular.AngleVertex);
                double radius = (P(angular.DimensionLineArcPoint) - center).Length;
                double a1 = Angle(center, P(angular.ExtensionLine1StartPoint));
                // The counterclockwise sweep from the first extension line to the second, in [0,
                // 2π).
                double sweep = Normalize(Angle(center, P(angular.ExtensionLine2StartPoint)) - a1);
                double start = a1;
                // The arc point picks which of the two angles is meant.
                if (Normalize(Angle(center, P(angular.DimensionLineArcPoint)) - a1) > sweep)
                {
                    // Example: the first line at 0° and the second at 90° give a sweep of 90°. An
                    // arc point at 180° lies beyond that sweep, so the arc instead starts at 90°
                    // and sweeps 270°, measuring the reflex angle.
                    start = a1 + sweep;
                    sweep = 2 * Math.PI - sweep;
                }
                foreach (Point p in new[] { P(angular.ExtensionLine1StartPoint), P(angular.ExtensionLine2StartPoint) })
                {
                    double distance = (p - center).Length;
                    if (distance > 1e-12)
                    {
                        Vector direction = (p - center) / distance;
                        // The extension line runs from the point toward the arc, outward when the
                        // arc lies beyond the point and inward when it lies nearer the vertex.
                        double sign = radius >= distance ? 1 : -1;
                        Stroke(m, thickness, null, false, p + direction * sign * arrow / 4, center + direction * (radius + sign * arrow / 2));
                    }
                }
                Stroke(m, thickness, null, false, ArcPoints(center, radius, start, sweep));
                // The arrow bases lie along the arc's tangents pointing into the arc:
                // counterclockwise at its start and clockwise at its end.
                Arrow(m, Polar(center, radius, start), Polar(new Point(), 1, start + Math.PI / 2) - new Point(), arrow);
                Arrow(m, Polar(center, radius, start + sweep), Polar(new Point(), 1, start + sweep - Math.PI / 2) - new Point(), arrow);
                double middle = start + sweep / 2;
                // The angle is not rounded; the style only gives its decimals. "%%d" becomes a
                // degree sign in Text. The text sits three quarters of a text height outside the
                // arc, turned along the tangent at the arc's middle.
                Text(m, FormatNumber(style, sweep * 180 / Math.PI, false) + "%%d", Polar(center, radius + h / 4 + h / 2, middle), h,
                     Readable(middle - Math.PI / 2), 0.5, 0.5);
                return;
            }

            var radial = dimension as DxfDimension.Radial;
            if (radial != null)
            {
                // A line from the centre to the arc point, with the arrow tip on the arc and the
                // "R" value above the line's middle.
                Point center = P(radial.Center), p = P(radial.ArcLineIntersectionPoint);
                Stroke(m, thickness, null, false, center, p);
                Arrow(m, p, center - p, arrow);
                TextAbove(m, "R" + FormatNumber(style, (p - center).Length, true), center + (p - center) / 2, Angle(center, p), h);
            }
        }

        /// <summary>The points of a bulged polyline segment after p1, up to but without p2.</summary>
        private static void AddBulge(List<Point> points, Point p1, Point p2, double bulge)
        {
            double chord = (p2 - p1).Length;
            // Zero bulge is a straight segment, and coincident end points have no arc, so no
            // points are added.
            if (bulge == 0 || chord < 1e-12)
            {
                return;
            }
            // The centre lies on the chord's left normal at h (1 - b^2) / (2 b) from its middle.
            Vector leftNormal = new Vector(-(p2 - p1).Y, (p2 - p1).X) / chord;
            // h in the formula is half the chord. Bulge 1 gives (1 - 1) / 2 = 0, putting the
            // centre on the chord's middle: a semicircle. A negative bulge moves the centre to the
            // other side and makes the sweep clockwise.
            Point center = p1 + (p2 - p1) / 2 + leftNormal * (chord / 2 * (1 - bulge * bulge) / (2 * bulge));
            // The included angle is 4 atan(bulge); bulge 1 gives π.
            Point[] arcPoints = ArcPoints(center, (p1 - center).Length, Angle(center, p1), 4 * Math.Atan(bulge));
            // The first point is p1, which the caller has already added, and the last is p2, which
            // the next vertex (or the figure's closing) supplies, so both are left out.
            points.AddRange(arcPoints.Skip(1).Take(arcPoints.Length - 2));
        }

        /// <summary>Points along an arc from start over sweep (counterclockwise if positive).</summary>
        private static Point[] ArcPoints(Point center, double radius, double start, double sweep)
        {
            // One step per 5° of sweep, but at least two steps. A 90° arc gives 18 steps and 19
            // points; a 1° arc gives 2 steps and 3 points.
            int n = Math.Max(2, (int)Math.Ceiling(Math.Abs(sweep) / (Math.PI / 36)));
            var points = new Point[n + 1];
            for (int i = 0; i <= n; i++)
            {
                points[i] = Polar(center, radius, start + sweep * i / n);
            }
            return points;
        }

        private void Stroke(Matrix m, double thickness, double[] dashes, bool closed, params Point[] points)
        {
            // A single NaN or infinite point skips the whole stroke.
            if (!IsDrawable(points))
            {
                return;
            }
            var path = new Path { Stroke = Brushes.Black, StrokeThickness = thickness, Data = Figure(m, closed, points) };
            if (dashes != null && dashes.Length > 0)
            {
                // Drawing units to multiples of the stroke thickness; a dot becomes a short dash.
                double scale = Math.Sqrt(Math.Abs(m.Determinant)) / thickness;
                // sqrt(|determinant|) is the factor by which m scales lengths. With factor 2,
                // thickness 0.5 and line type lengths 0.5 and -0.25, the scale is 4 and the dash
                // array is 2, 1. Negative DXF lengths are gaps; the signs are dropped because WPF
                // alternates dash and gap itself, and a zero-length dot becomes 1.
                path.StrokeDashArray = new DoubleCollection(dashes.Select(l => Math.Max(Math.Abs(l) * scale, 1)));
            }
            DrawingCanvas.Children.Add(path);
        }

        /// <summary>A filled arrow with its tip at tip, its base toward back.</summary>
        private void Arrow(Matrix m, Point tip, Vector back, double size)
        {
            // The negated comparison also rejects a NaN length, not only a zero one.
            if (!(back.Length > 1e-12) || !IsDrawable(tip))
            {
                return;
            }
            back.Normalize();
            Point basePoint = tip + back * size;
            Vector side = new Vector(-back.Y, back.X) * size / 6;
            // The arrow is as long as size and a third of size wide, in drawing units; m maps it
            // to the canvas like any stroke.
            DrawingCanvas.Children.Add(new Path { Fill = Brushes.Black, Data = Figure(m, true, tip, basePoint + side, basePoint - side) });
        }

        private static PathGeometry Figure(Matrix m, bool closed, params Point[] points)
        {
            // Only closed figures are filled, so open strokes stay plain lines. The points are
            // transformed here, so callers pass drawing units.
            var figure = new PathFigure { StartPoint = m.Transform(points[0]), IsClosed = closed, IsFilled = closed };
            figure.Segments.Add(new PolyLineSegment(points.Skip(1).Select(m.Transform), true));
            var geometry = new PathGeometry();
            geometry.Figures.Add(figure);
            return geometry;
        }

        /// <summary>Text along a line through middle with direction angle, set above it and never upside down.</summary>
        private void TextAbove(Matrix m, string text, Point middle, double angle, double height)
        {
            // Readable turns directions between 90° and 270° by 180°, so text along a line
            // pointing left reads left to right. up is the left normal of that direction, so the
            // text moves three quarters of its height to the reading side.
            angle = Readable(angle);
            var up = new Vector(-Math.Sin(angle), Math.Cos(angle));
            Text(m, text, middle + up * (height / 4 + height / 2), height, angle, 0.5, 0.5);
        }

        /// <summary>
        /// Text of the given cap height at anchor, turned counterclockwise by angle (drawing units);
        /// alignX and alignY say which point of the text (0 left/top, 1 right/bottom) is the anchor.
        /// </summary>
        private void Text(Matrix m, string text, Point anchor, double height, double angle, double alignX, double alignY)
        {
            if (string.IsNullOrEmpty(text) || !IsDrawable(anchor) || !(height > 0))
            {
                return;
            }
            // m flips y, so the on-screen angle is taken from the mapped direction. Text at 30°
            // counterclockwise maps to the direction (cos 30°, -sin 30°), a WPF rotation of -30°,
            // which still turns it counterclockwise on screen.
            Vector direction = m.Transform(new Vector(Math.Cos(angle), Math.Sin(angle)));
            // The DXF control codes for degree, diameter and plus-minus become their symbols. The
            // render origin at (alignX, alignY) turns the text about its anchor.
            var textBlock = new TextBlock
            {
                Text = text.Replace("%%d", "°").Replace("%%D", "°").Replace("%%c", "Ø").Replace("%%C", "Ø").Replace("%%p", "±").Replace("%%P", "±"),
                // DXF gives the cap height, WPF the em size.
                FontSize = Math.Max(height * Math.Sqrt(Math.Abs(m.Determinant)) / 0.7, 0.1),
                Foreground = Brushes.Black,
                TextAlignment = alignX == 0 ? TextAlignment.Left : alignX == 1 ? TextAlignment.Right : TextAlignment.Center,
                RenderTransformOrigin = new Point(alignX, alignY),
                RenderTransform = new RotateTransform(Math.Atan2(direction.Y, direction.X) * 180 / Math.PI)
            };
            // Measured in place, with the font it inherits.
            DrawingCanvas.Children.Add(textBlock);
            // Measuring with unbounded space gives the text's natural size for placing it.
            textBlock.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            Point p = m.Transform(anchor);
            // Shifts the block so the anchor falls at the given fractions of its size: with alignX
            // 0.5, a width of 40 and an anchor at x 100, the left edge is at 80.
            Canvas.SetLeft(textBlock, p.X - alignX * textBlock.DesiredSize.Width);
            Canvas.SetTop(textBlock, p.Y - alignY * textBlock.DesiredSize.Height);
        }

        /// <summary>A dimension value as the dimension style shows it (rounding, zero suppression).</summary>
        private static string FormatNumber(DxfDimensionStyle style, double value, bool round)
        {
            int decimals = 2;
            if (style.Rounding > 0)
            {
                // The decimals follow the rounding step: 0.25 gives 2, 0.5 gives 1 and 1 gives 0.
                // Without a rounding step, 2 decimals are used.
                string rounding = style.Rounding.ToString("0.########", CultureInfo.InvariantCulture);
                decimals = rounding.Contains(".") ? rounding.Length - rounding.IndexOf('.') - 1 : 0;
                if (round)
                {
                    // Rounds to the nearest multiple of the step: 3.13 with step 0.25 is 12.52
                    // steps, which rounds to 13 and gives 3.25.
                    value = Math.Round(value / style.Rounding) * style.Rounding;
                }
            }
            string text = value.ToString("F" + decimals, CultureInfo.InvariantCulture);
            int zeroHandling = (int)style.ZeroHandling;
            // Bit 8 of the zero handling drops trailing zeros and a bare point ("3.50" to "3.5",
            // "3.00" to "3"); bit 4 drops a leading zero ("0.5" to ".5").
            if ((zeroHandling & 8) != 0 && text.Contains("."))
            {
                text = text.TrimEnd('0').TrimEnd('.');
            }
            if ((zeroHandling & 4) != 0 && text.StartsWith("0.", StringComparison.Ordinal))
            {
                text = text.Substring(1);
            }
            // A negative value that formats as "-0" is shown as "0".
            return text == "-0" ? "0" : text;
        }

        /// <summary>At least one point, none of them NaN or infinite (an undefined dimension has such points).</summary>
        private static bool IsDrawable(params Point[] points)
        {
            // The sum is NaN if either coordinate is NaN, and also when the coordinates are
            // infinities of opposite sign.
            return points.Length > 0 && points.All(p => !double.IsNaN(p.X + p.Y) && !double.IsInfinity(p.X + p.Y));
        }

        private static Point P(Point3D p)
        {
            return new Point(p.X, p.Y);
        }

        private static Point Polar(Point center, double radius, double angle)
        {
            return new Point(center.X + radius * Math.Cos(angle), center.Y + radius * Math.Sin(angle));
        }

        private static double Angle(Point from, Point to)
        {
            return Math.Atan2(to.Y - from.Y, to.X - from.X);
        }

        /// <summary>The angle brought into [0, 2 pi).</summary>
        private static double Normalize(double angle)
        {
            // % keeps the sign, so a negative remainder is shifted up: -π/2 becomes 3π/2.
            angle %= 2 * Math.PI;
            return angle < 0 ? angle + 2 * Math.PI : angle;
        }

        private static double Readable(double angle)
        {
            angle = Normalize(angle);
            // Angles just above 90° up to 270° are turned by 180°: 180° gives 0° and 270° gives
            // 90°. 90° itself is kept, and the small epsilon absorbs rounding.
            return angle > Math.PI / 2 + 1e-9 && angle <= 3 * Math.PI / 2 + 1e-9 ? angle - Math.PI : angle;
        }

        #endregion

        #region Weld buildup

        private void RedrawSegments()
        {
            // The overlay is rebuilt from scratch on each call.
            SegmentCanvas.Children.Clear();
            if (!ShowWeldBuildup)
            {
                return;
            }
            // A null list draws as no segments.
            List<WeldBuildupSegment> segments = WBSegments ?? new List<WeldBuildupSegment>();
            for (int i = 0; i < segments.Count; i++)
            {
                WeldBuildupSegment segment = segments[i];
                // The dragged segment is drawn from the live dragPoints as a new spline; the
                // others use their stored path and points.
                Point[] points = i == dragSegment ? dragPoints : GetPoints(segment);
                string data = i == dragSegment ? WeldBuildupSegment.CreateCardinalSplinePathString(points) : segment.Path;
                var path = new Path { Stroke = Brushes.Blue, StrokeThickness = 1, Data = Geometry.Parse(data) };
                SegmentCanvas.Children.Add(path);
                var label = new TextBlock { Text = segment.Label, FontSize = 8, Foreground = Brushes.Blue };
                SegmentCanvas.Children.Add(label);
                label.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
                // The label is centred on the segment's middle point.
                Canvas.SetLeft(label, points[1].X - label.DesiredSize.Width / 2);
                Canvas.SetTop(label, points[1].Y - label.DesiredSize.Height / 2);
                // In Modify mode, every segment shows handles on its three points, which are the
                // points a click can grab.
                if (WBEditMode == WeldBuildupUCEditMode.Modify)
                {
                    foreach (Point p in points)
                    {
                        AddHandle(p);
                    }
                }
            }
            // In Add mode, the clicks collected so far for the next segment are shown.
            if (WBEditMode == WeldBuildupUCEditMode.Add)
            {
                foreach (Point p in pendingPoints)
                {
                    AddHandle(p);
                }
            }
        }

        private void AddHandle(Point p)
        {
            var handle = new Ellipse { Width = 4, Height = 4, Fill = Brushes.Red };
            // Offsets by half the 4-unit size so the dot is centred on p.
            Canvas.SetLeft(handle, p.X - 2);
            Canvas.SetTop(handle, p.Y - 2);
            SegmentCanvas.Children.Add(handle);
        }

        /// <summary>Start, the point the bead passes through (where the label sits), end.</summary>
        private static Point[] GetPoints(WeldBuildupSegment segment)
        {
            // Splits the path on spaces and commas and keeps the tokens that parse as numbers, so
            // path command letters that stand alone drop out. For "M 0,0 C 1,1 2,2 3,3" the
            // numbers are 0 0 1 1 2 2 3 3: the start is (0,0) and the end is (3,3).
            double[] numbers = segment.Path.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(s =>
                {
                    double d;
                    return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : double.NaN;
                })
                .Where(d => !double.IsNaN(d)).ToArray();
            return new[]
            {
                new Point(numbers[0], numbers[1]),
                new Point(segment.LabelPosX, segment.LabelPosY),
                new Point(numbers[numbers.Length - 2], numbers[numbers.Length - 1])
            };
        }

        private void Root_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // With the overlay hidden or no edit mode, clicks are left unhandled for other
            // handlers.
            if (!ShowWeldBuildup || WBEditMode == WeldBuildupUCEditMode.None)
            {
                return;
            }
            // Taken in the segment canvas's own coordinates, the same space the segment points are
            // stored in, so the preview rotation and scaling are undone.
            Point click = e.GetPosition(SegmentCanvas);
            // Edits work on a copy, so the bound list is never changed in place. In Add mode
            // before the third click, the copy is simply discarded.
            var segments = new List<WeldBuildupSegment>(WBSegments ?? new List<WeldBuildupSegment>());
            switch (WBEditMode)
            {
                case WeldBuildupUCEditMode.Add:
                    pendingPoints.Add(click);
                    // The third click completes a segment from the three points in click order,
                    // labelled with the smallest free number.
                    if (pendingPoints.Count == 3)
                    {
                        segments.Add(new WeldBuildupSegment(pendingPoints.ToArray(), NextLabel(segments)));
                        // Setting the property runs OnSegmentsChanged, which clears pendingPoints,
                        // so the next click starts a new segment.
                        SetCurrentValue(WBSegmentsProperty, segments);
                    }
                    RedrawSegments();
                    break;
                case WeldBuildupUCEditMode.Remove:
                    var pen = new Pen(Brushes.Black, 2 * PickDistance);
                    // The first segment in list order whose path passes within PickDistance of the
                    // click, or whose label point does, is removed.
                    WeldBuildupSegment hit = segments.FirstOrDefault(s =>
                        Geometry.Parse(s.Path).StrokeContains(pen, click) || (GetPoints(s)[1] - click).Length < PickDistance);
                    if (hit != null)
                    {
                        segments.Remove(hit);
                        SetCurrentValue(WBSegmentsProperty, segments);
                    }
                    break;
                case WeldBuildupUCEditMode.Modify:
                    // Starting at PickDistance means only points strictly closer count. Each
                    // closer point replaces the earlier choice, so on a tie the first found is
                    // kept.
                    double nearest = PickDistance;
                    for (int i = 0; i < segments.Count; i++)
                    {
                        Point[] points = GetPoints(segments[i]);
                        for (int k = 0; k < 3; k++)
                        {
                            if ((points[k] - click).Length < nearest)
                            {
                                nearest = (points[k] - click).Length;
                                dragSegment = i;
                                dragPoint = k;
                                dragPoints = points;
                            }
                        }
                    }
                    if (dragSegment >= 0)
                    {
                        // Capturing keeps move and release events coming even when the pointer
                        // leaves Root mid-drag.
                        Root.CaptureMouse();
                    }
                    break;
            }
            // Marked handled in every edit mode, even when the click hits nothing.
            e.Handled = true;
        }

        private void Root_MouseMove(object sender, MouseEventArgs e)
        {
            if (dragSegment >= 0)
            {
                // Only the grabbed point moves; redrawing shows the segment through the live
                // points.
                dragPoints[dragPoint] = e.GetPosition(SegmentCanvas);
                RedrawSegments();
            }
        }

        private void Root_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (dragSegment < 0)
            {
                return;
            }
            Root.ReleaseMouseCapture();
            var segments = new List<WeldBuildupSegment>(WBSegments);
            WeldBuildupSegment moved = segments[dragSegment];
            // The segment keeps its Uid and label and takes the dragged points.
            segments[dragSegment] = new WeldBuildupSegment(moved.Uid, dragPoints, moved.Label);
            // Cleared before the list is set, so the redraw the new list triggers draws every
            // segment from its stored path.
            dragSegment = -1;
            SetCurrentValue(WBSegmentsProperty, segments);
        }

        /// <summary>The smallest positive number not yet used as a label.</summary>
        private static string NextLabel(List<WeldBuildupSegment> segments)
        {
            // Labels "1" and "3" give "2"; labels that are not numbers never match and are
            // ignored.
            int label = 1;
            while (segments.Any(s => s.Label == label.ToString(CultureInfo.InvariantCulture)))
            {
                label++;
            }
            return label.ToString(CultureInfo.InvariantCulture);
        }

        private void Root_MouseWheel(object sender, MouseWheelEventArgs e)
        {
            if (!NavigationActivated)
            {
                return;
            }
            Point p = e.GetPosition(Root);
            // Each wheel event zooms by 10%, in or out, whatever the size of Delta.
            double factor = e.Delta > 0 ? 1.1 : 1 / 1.1;
            // The cast needs Root's RenderTransform to be a MatrixTransform; each wheel event
            // replaces it with a new one. This zoom is separate from PreviewScaling, which only
            // acts on the two canvases.
            Matrix view = ((MatrixTransform)Root.RenderTransform).Matrix;
            // p is in Root's own coordinates, so prepending the scale about p keeps the point
            // under the pointer fixed on screen.
            view.ScaleAtPrepend(factor, factor, p.X, p.Y);
            Root.RenderTransform = new MatrixTransform(view);
            e.Handled = true;
        }

        #endregion
    }
}
