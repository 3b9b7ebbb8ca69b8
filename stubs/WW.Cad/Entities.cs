// Stand-in for the outside DXF library's entity types (namespace WW.Cad.Model.Entities): only
// what WPSMaker uses, written for this build. Angles are in radians.
namespace WW.Cad.Model.Entities
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using WW.Cad.Model.Tables;
    using WW.Math;

    /// <summary>DXF text alignment, group 72 (values as in DXF).</summary>
    public enum TextHorizontalAlignment
    {
        Left = 0,
        Center = 1,
        Right = 2,
        Aligned = 3,
        Middle = 4,
        Fit = 5,
    }

    /// <summary>DXF text alignment, group 73 (values as in DXF).</summary>
    public enum TextVerticalAlignment
    {
        Baseline = 0,
        Middle = 2,
        Top = 3,
    }

    /// <summary>Which point of a multiline text its insertion point is (values as in DXF).</summary>
    public enum AttachmentPoint
    {
        TopLeft = 1,
        MiddleCenter = 5,
        BottomLeft = 7,
        BottomRight = 9,
    }

    /// <summary>A drawing element. Layer null means layer "0", LineType null means ByLayer.</summary>
    public abstract class DxfEntity
    {
        internal DxfEntity()
        {
            LineWeight = -1;
        }

        public DxfLayer Layer { get; set; }

        public DxfLineType LineType { get; set; }

        /// <summary>In hundredths of a millimetre; -1 is ByLayer, -2 ByBlock, -3 default.</summary>
        public short LineWeight { get; set; }
    }

    public class DxfEntityCollection : Collection<DxfEntity>
    {
    }

    public class DxfLine : DxfEntity
    {
        public DxfLine(Point2D start, Point2D end)
        {
            Start = new Point3D(start.X, start.Y, 0);
            End = new Point3D(end.X, end.Y, 0);
        }

        public Point3D Start { get; set; }

        public Point3D End { get; set; }
    }

    /// <summary>A polyline in the XY plane; a vertex's bulge shapes the segment to the next vertex.</summary>
    public class DxfLwPolyline : DxfEntity
    {
        public DxfLwPolyline()
        {
            Vertices = new List<Vertex>();
        }

        /// <summary>A closed polyline has a segment from the last vertex back to the first.</summary>
        public bool Closed { get; set; }

        public List<Vertex> Vertices { get; private set; }

        public class Vertex
        {
            /// <param name="position">The vertex.</param>
            /// <param name="bulge">tan(sweep / 4) of the arc to the next vertex: 0 straight, positive counterclockwise.</param>
            public Vertex(Point2D position, double bulge)
            {
                Position = position;
                Bulge = bulge;
            }

            public Point2D Position { get; set; }

            public double Bulge { get; set; }
        }
    }

    /// <summary>A counterclockwise arc from StartAngle to EndAngle (radians).</summary>
    public class DxfArc : DxfEntity
    {
        public DxfArc(Point3D center, double radius, double startAngle, double endAngle)
        {
            Center = center;
            Radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;
        }

        public Point3D Center { get; set; }

        public double Radius { get; set; }

        public double StartAngle { get; set; }

        public double EndAngle { get; set; }
    }

    public class DxfCircle : DxfEntity
    {
        public DxfCircle(Point3D center, double radius)
        {
            Center = center;
            Radius = radius;
        }

        public Point3D Center { get; set; }

        public double Radius { get; set; }
    }

    /// <summary>
    /// A single line of text. With Left/Baseline alignment it starts at AlignmentPoint1; with any
    /// other alignment AlignmentPoint2 is the aligned point (both for Aligned and Fit).
    /// </summary>
    public class DxfText : DxfEntity
    {
        public DxfText()
        {
            Text = string.Empty;
            Height = 1;
        }

        public string Text { get; set; }

        public double Height { get; set; }

        public Point3D AlignmentPoint1 { get; set; }

        public Point3D AlignmentPoint2 { get; set; }

        public TextHorizontalAlignment HorizontalAlignment { get; set; }

        public TextVerticalAlignment VerticalAlignment { get; set; }

        /// <summary>Counterclockwise, in radians.</summary>
        public double Rotation { get; set; }

        /// <summary>Null means "Standard".</summary>
        public DxfTextStyle Style { get; set; }
    }

    /// <summary>Multiline text; lines are separated by "\P".</summary>
    public class DxfMText : DxfEntity
    {
        public DxfMText(string text, Point3D insertionPoint, double height)
        {
            Text = text;
            InsertionPoint = insertionPoint;
            Height = height;
            AttachmentPoint = AttachmentPoint.TopLeft;
        }

        public string Text { get; set; }

        public Point3D InsertionPoint { get; set; }

        public double Height { get; set; }

        public AttachmentPoint AttachmentPoint { get; set; }
    }

    /// <summary>A leader line with an arrow at its first vertex, pointing to an annotation.</summary>
    public class DxfLeader : DxfEntity
    {
        public DxfLeader(DxfModel model)
        {
            Vertices = new List<Point3D>();
            DimensionStyle = model.DefaultDimensionStyle;
        }

        public List<Point3D> Vertices { get; private set; }

        /// <summary>The text the leader belongs to, or null.</summary>
        public DxfEntity AssociatedAnnotation { get; set; }

        internal DxfDimensionStyle DimensionStyle { get; private set; }
    }

    /// <summary>Places a block: BasePoint goes to InsertionPoint, then scale and rotation apply.</summary>
    public class DxfInsert : DxfEntity
    {
        public DxfInsert(DxfBlock block)
        {
            Block = block;
            ScaleFactor = new Vector3D(1, 1, 1);
        }

        public DxfBlock Block { get; private set; }

        public Point3D InsertionPoint { get; set; }

        /// <summary>Counterclockwise, in radians.</summary>
        public double Rotation { get; set; }

        public Vector3D ScaleFactor { get; set; }
    }

    /// <summary>
    /// A dimension, given by its definition points. Its lines, arrows and text are drawn from
    /// those points and the dimension style when bounds are taken and when it is written.
    /// </summary>
    public abstract class DxfDimension : DxfEntity
    {
        internal DxfDimension(DxfDimensionStyle dimensionStyle)
        {
            DimensionStyle = dimensionStyle;
            DimensionStyleOverrides = new DxfDimensionStyleOverrides();
        }

        public DxfDimensionStyle DimensionStyle { get; private set; }

        public DxfDimensionStyleOverrides DimensionStyleOverrides { get; private set; }

        /// <summary>The DXF dimension type (group 70 without flags).</summary>
        internal abstract int DimensionType { get; }

        /// <summary>The measured value: a length, or an angle in radians.</summary>
        internal abstract double Measurement { get; }

        /// <summary>The points that define the dimension.</summary>
        internal abstract Point3D[] DefinitionPoints { get; }

        /// <summary>False if a definition point is NaN or infinite; such a dimension is neither drawn nor written.</summary>
        internal bool IsDefined
        {
            get
            {
                foreach (Point3D p in DefinitionPoints)
                {
                    if (double.IsNaN(p.X + p.Y + p.Z) || double.IsInfinity(p.X + p.Y + p.Z))
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        internal double ExtensionLineOffset
        {
            get
            {
                return DimensionStyleOverrides.HasExtensionLineOffset
                    ? DimensionStyleOverrides.ExtensionLineOffset
                    : DimensionStyle.ExtensionLineOffset;
            }
        }

        /// <summary>
        /// The lines, arcs, arrows and text that show the dimension, in drawing coordinates, and
        /// the middle point of its text.
        /// </summary>
        internal abstract List<DxfEntity> CreateGraphics(out Point3D textMiddle);

        private DxfLine NewLine(Point3D a, Point3D b, short lineWeight)
        {
            return new DxfLine(new Point2D(), new Point2D()) { Start = a, End = b, LineWeight = lineWeight };
        }

        /// <summary>A filled arrow with its tip at tip and its base toward tip + back * size.</summary>
        private DxfSolid NewArrow(Point3D tip, Point3D back)
        {
            double size = DimensionStyle.ArrowSize;
            Point3D basePoint = PlaneMath.Add(tip, PlaneMath.Scale(back, size));
            Point3D side = PlaneMath.Scale(PlaneMath.Perp(back), size / 6);
            return new DxfSolid(tip, PlaneMath.Add(basePoint, side), PlaneMath.Sub(basePoint, side))
            {
                LineWeight = DimensionStyle.DimensionLineWeight
            };
        }

        /// <summary>Text centred at middle, turned by angle but never upside down.</summary>
        private DxfText NewText(string text, Point3D middle, double angle)
        {
            return new DxfText
            {
                Text = text,
                Height = DimensionStyle.TextHeight,
                AlignmentPoint1 = middle,
                AlignmentPoint2 = middle,
                HorizontalAlignment = TextHorizontalAlignment.Center,
                VerticalAlignment = TextVerticalAlignment.Middle,
                Rotation = angle,
            };
        }

        /// <summary>The angle turned by a half turn if the text would read upside down.</summary>
        private static double Readable(double angle)
        {
            angle = PlaneMath.Normalize(angle);
            if (angle > System.Math.PI / 2 + 1e-9 && angle <= 3 * System.Math.PI / 2 + 1e-9)
            {
                angle -= System.Math.PI;
            }

            return angle;
        }

        /// <summary>An extension line along direction from the measured point origin to the dimension line at distance.</summary>
        private void AddExtensionLine(List<DxfEntity> result, Point3D origin, Point3D direction, double distance)
        {
            double sign = distance >= 0 ? 1 : -1;
            double start = System.Math.Abs(distance) > ExtensionLineOffset ? sign * ExtensionLineOffset : distance;
            double end = distance + sign * DimensionStyle.ExtensionLineExtension;
            result.Add(NewLine(
                PlaneMath.Add(origin, PlaneMath.Scale(direction, start)),
                PlaneMath.Add(origin, PlaneMath.Scale(direction, end)),
                DimensionStyle.ExtensionLineWeight));
        }

        /// <summary>Text along a line through middle with direction angle, set above it.</summary>
        private DxfText TextAbove(string text, Point3D middle, double angle, out Point3D textMiddle)
        {
            angle = Readable(angle);
            Point3D up = new Point3D(-System.Math.Sin(angle), System.Math.Cos(angle), 0);
            textMiddle = PlaneMath.Add(middle, PlaneMath.Scale(up, DimensionStyle.TextGap + DimensionStyle.TextHeight / 2));
            return NewText(text, textMiddle, angle);
        }

        /// <summary>Measures the distance between two points, along the line through them.</summary>
        public sealed class Aligned : DxfDimension
        {
            public Aligned(DxfDimensionStyle dimensionStyle)
                : base(dimensionStyle)
            {
            }

            public Point3D ExtensionLine1StartPoint { get; set; }

            public Point3D ExtensionLine2StartPoint { get; set; }

            /// <summary>Any point on the dimension line.</summary>
            public Point3D DimensionLineLocation { get; set; }

            internal override int DimensionType
            {
                get { return 1; }
            }

            internal override Point3D[] DefinitionPoints
            {
                get { return new[] { ExtensionLine1StartPoint, ExtensionLine2StartPoint, DimensionLineLocation }; }
            }

            internal override double Measurement
            {
                get { return PlaneMath.Distance(ExtensionLine1StartPoint, ExtensionLine2StartPoint); }
            }

            internal override List<DxfEntity> CreateGraphics(out Point3D textMiddle)
            {
                Point3D p1 = ExtensionLine1StartPoint;
                Point3D p2 = ExtensionLine2StartPoint;
                double length = Measurement;
                Point3D dir = length > 1e-12 ? PlaneMath.Scale(PlaneMath.Sub(p2, p1), 1 / length) : new Point3D(1, 0, 0);
                Point3D normal = PlaneMath.Perp(dir);
                double offset = PlaneMath.Dot(PlaneMath.Sub(DimensionLineLocation, p1), normal);
                Point3D q1 = PlaneMath.Add(p1, PlaneMath.Scale(normal, offset));
                Point3D q2 = PlaneMath.Add(p2, PlaneMath.Scale(normal, offset));

                var result = new List<DxfEntity>();
                AddExtensionLine(result, p1, normal, offset);
                AddExtensionLine(result, p2, normal, offset);
                result.Add(NewLine(q1, q2, DimensionStyle.DimensionLineWeight));
                result.Add(NewArrow(q1, dir));
                result.Add(NewArrow(q2, PlaneMath.Scale(dir, -1)));
                result.Add(TextAbove(DimensionStyle.FormatLength(length), PlaneMath.Mid(q1, q2), System.Math.Atan2(dir.Y, dir.X), out textMiddle));
                return result;
            }
        }

        /// <summary>Measures the angle at AngleVertex between the rays to the two extension line points.</summary>
        public sealed class Angular3Point : DxfDimension
        {
            public Angular3Point(DxfDimensionStyle dimensionStyle)
                : base(dimensionStyle)
            {
            }

            public Point3D AngleVertex { get; set; }

            public Point3D ExtensionLine1StartPoint { get; set; }

            public Point3D ExtensionLine2StartPoint { get; set; }

            /// <summary>A point on the dimension arc; it also picks which of the two angles is shown.</summary>
            public Point3D DimensionLineArcPoint { get; set; }

            internal override int DimensionType
            {
                get { return 5; }
            }

            internal override Point3D[] DefinitionPoints
            {
                get { return new[] { AngleVertex, ExtensionLine1StartPoint, ExtensionLine2StartPoint, DimensionLineArcPoint }; }
            }

            internal override double Measurement
            {
                get
                {
                    double start, sweep;
                    GetArc(out start, out sweep);
                    return sweep;
                }
            }

            /// <summary>The measured arc: counterclockwise from start, over sweep, holding the arc point.</summary>
            private void GetArc(out double start, out double sweep)
            {
                double a1 = PlaneMath.Angle(AngleVertex, ExtensionLine1StartPoint);
                double a2 = PlaneMath.Angle(AngleVertex, ExtensionLine2StartPoint);
                double arcPoint = PlaneMath.Angle(AngleVertex, DimensionLineArcPoint);
                sweep = PlaneMath.Normalize(a2 - a1);
                if (PlaneMath.Normalize(arcPoint - a1) <= sweep)
                {
                    start = a1;
                }
                else
                {
                    start = a2;
                    sweep = 2 * System.Math.PI - sweep;
                }
            }

            internal override List<DxfEntity> CreateGraphics(out Point3D textMiddle)
            {
                Point3D center = AngleVertex;
                double radius = PlaneMath.Distance(center, DimensionLineArcPoint);
                double start, sweep;
                GetArc(out start, out sweep);
                double end = start + sweep;

                var result = new List<DxfEntity>();
                foreach (Point3D p in new[] { ExtensionLine1StartPoint, ExtensionLine2StartPoint })
                {
                    double distance = PlaneMath.Distance(center, p);
                    if (distance > 1e-12)
                    {
                        Point3D direction = PlaneMath.Scale(PlaneMath.Sub(p, center), 1 / distance);
                        AddExtensionLine(result, p, direction, radius - distance);
                    }
                }

                result.Add(new DxfArc(center, radius, start, end) { LineWeight = DimensionStyle.DimensionLineWeight });
                result.Add(NewArrow(PlaneMath.Polar(center, radius, start), PlaneMath.Polar(new Point3D(), 1, start + System.Math.PI / 2)));
                result.Add(NewArrow(PlaneMath.Polar(center, radius, end), PlaneMath.Polar(new Point3D(), 1, end - System.Math.PI / 2)));
                double middle = start + sweep / 2;
                textMiddle = PlaneMath.Polar(center, radius + DimensionStyle.TextGap + DimensionStyle.TextHeight / 2, middle);
                result.Add(NewText(DimensionStyle.FormatAngle(sweep), textMiddle, Readable(middle - System.Math.PI / 2)));
                return result;
            }
        }

        /// <summary>Measures the radius of an arc from its center to a point on it.</summary>
        public sealed class Radial : DxfDimension
        {
            public Radial(DxfDimensionStyle dimensionStyle)
                : base(dimensionStyle)
            {
            }

            public Point3D Center { get; set; }

            public Point3D ArcLineIntersectionPoint { get; set; }

            internal override int DimensionType
            {
                get { return 4; }
            }

            internal override Point3D[] DefinitionPoints
            {
                get { return new[] { Center, ArcLineIntersectionPoint }; }
            }

            internal override double Measurement
            {
                get { return PlaneMath.Distance(Center, ArcLineIntersectionPoint); }
            }

            internal override List<DxfEntity> CreateGraphics(out Point3D textMiddle)
            {
                double radius = Measurement;
                double angle = PlaneMath.Angle(Center, ArcLineIntersectionPoint);
                var result = new List<DxfEntity>();
                result.Add(NewLine(Center, ArcLineIntersectionPoint, DimensionStyle.DimensionLineWeight));
                result.Add(NewArrow(ArcLineIntersectionPoint, PlaneMath.Polar(new Point3D(), 1, angle + System.Math.PI)));
                result.Add(TextAbove("R" + DimensionStyle.FormatLength(radius), PlaneMath.Mid(Center, ArcLineIntersectionPoint), angle, out textMiddle));
                return result;
            }
        }
    }

    /// <summary>A filled triangle; only dimension arrows use it.</summary>
    internal sealed class DxfSolid : DxfEntity
    {
        internal DxfSolid(Point3D p1, Point3D p2, Point3D p3)
        {
            Points = new[] { p1, p2, p3 };
        }

        internal Point3D[] Points { get; private set; }
    }

    /// <summary>Plane vector helpers on Point3D (z is carried from the first operand).</summary>
    internal static class PlaneMath
    {
        internal static Point3D Add(Point3D a, Point3D b)
        {
            return new Point3D(a.X + b.X, a.Y + b.Y, a.Z + b.Z);
        }

        internal static Point3D Sub(Point3D a, Point3D b)
        {
            return new Point3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        }

        internal static Point3D Scale(Point3D a, double f)
        {
            return new Point3D(a.X * f, a.Y * f, a.Z * f);
        }

        internal static Point3D Mid(Point3D a, Point3D b)
        {
            return Scale(Add(a, b), 0.5);
        }

        /// <summary>The vector turned a quarter turn counterclockwise in the XY plane.</summary>
        internal static Point3D Perp(Point3D a)
        {
            return new Point3D(-a.Y, a.X, 0);
        }

        internal static double Dot(Point3D a, Point3D b)
        {
            return a.X * b.X + a.Y * b.Y;
        }

        internal static double Distance(Point3D a, Point3D b)
        {
            double dx = b.X - a.X, dy = b.Y - a.Y, dz = b.Z - a.Z;
            return System.Math.Sqrt(dx * dx + dy * dy + dz * dz);
        }

        /// <summary>The direction from a to b in the XY plane.</summary>
        internal static double Angle(Point3D a, Point3D b)
        {
            return System.Math.Atan2(b.Y - a.Y, b.X - a.X);
        }

        internal static Point3D Polar(Point3D center, double radius, double angle)
        {
            return new Point3D(center.X + radius * System.Math.Cos(angle), center.Y + radius * System.Math.Sin(angle), center.Z);
        }

        /// <summary>The angle brought into [0, 2 pi).</summary>
        internal static double Normalize(double angle)
        {
            double twoPi = 2 * System.Math.PI;
            angle %= twoPi;
            if (angle < 0)
            {
                angle += twoPi;
            }

            return angle >= twoPi ? 0 : angle;
        }
    }
}
