// Stand-in for the outside DXF library's bounds calculation (namespace WW.Cad.Drawing): only
// what WPSMaker uses, written for this build.
namespace WW.Cad.Drawing
{
    using System.Collections.Generic;
    using WW.Cad.Model;
    using WW.Cad.Model.Entities;
    using WW.Math;
    using WW.Math.Geometry;

    /// <summary>
    /// Gathers the extents of entities into <see cref="Bounds"/>: curves exactly (arcs and
    /// bulged polyline segments by their extreme points), block inserts through their
    /// insertion point, scale and rotation, dimensions by their lines, arrows and text. Text is
    /// taken as a box 0.6 of its height wide per character.
    /// </summary>
    public class BoundsCalculator
    {
        private const double CharacterWidth = 0.6;
        private const int MaxBlockDepth = 32;

        public BoundsCalculator()
        {
            Bounds = new Bounds3D();
        }

        public Bounds3D Bounds { get; private set; }

        /// <summary>Adds the model space entities of the model to Bounds.</summary>
        public void GetBounds(DxfModel model)
        {
            foreach (DxfEntity entity in model.Entities)
            {
                Add(entity, Transform.Identity, 0);
            }
        }

        private void Add(DxfEntity entity, Transform t, int depth)
        {
            var line = entity as DxfLine;
            if (line != null)
            {
                Update(t, line.Start);
                Update(t, line.End);
                return;
            }

            var polyline = entity as DxfLwPolyline;
            if (polyline != null)
            {
                AddPolyline(polyline, t);
                return;
            }

            var arc = entity as DxfArc;
            if (arc != null)
            {
                AddArc(t, arc.Center, arc.Radius, arc.StartAngle, PlaneMath.Normalize(arc.EndAngle - arc.StartAngle));
                return;
            }

            var circle = entity as DxfCircle;
            if (circle != null)
            {
                AddArc(t, circle.Center, circle.Radius, 0, 2 * System.Math.PI);
                return;
            }

            var text = entity as DxfText;
            if (text != null)
            {
                AddText(text, t);
                return;
            }

            var mtext = entity as DxfMText;
            if (mtext != null)
            {
                AddMText(mtext, t);
                return;
            }

            var leader = entity as DxfLeader;
            if (leader != null)
            {
                foreach (Point3D p in leader.Vertices)
                {
                    Update(t, p);
                }

                return;
            }

            var solid = entity as DxfSolid;
            if (solid != null)
            {
                foreach (Point3D p in solid.Points)
                {
                    Update(t, p);
                }

                return;
            }

            var insert = entity as DxfInsert;
            if (insert != null)
            {
                if (insert.Block != null && depth < MaxBlockDepth)
                {
                    Transform inner = t.After(Transform.Insert(insert));
                    foreach (DxfEntity child in insert.Block.Entities)
                    {
                        Add(child, inner, depth + 1);
                    }
                }

                return;
            }

            var dimension = entity as DxfDimension;
            if (dimension != null && dimension.IsDefined)
            {
                Point3D textMiddle;
                foreach (DxfEntity part in dimension.CreateGraphics(out textMiddle))
                {
                    Add(part, t, depth);
                }
            }
        }

        private void Update(Transform t, Point3D p)
        {
            Bounds.Update(t.Apply(p));
        }

        private void AddPolyline(DxfLwPolyline polyline, Transform t)
        {
            List<DxfLwPolyline.Vertex> vertices = polyline.Vertices;
            int count = vertices.Count;
            for (int i = 0; i < count; i++)
            {
                Point3D p1 = ToPoint3D(vertices[i].Position);
                Update(t, p1);
                if (i + 1 == count && !polyline.Closed)
                {
                    break;
                }

                double bulge = vertices[i].Bulge;
                Point3D p2 = ToPoint3D(vertices[(i + 1) % count].Position);
                double chord = PlaneMath.Distance(p1, p2);
                if (bulge == 0 || chord < 1e-12)
                {
                    continue;
                }

                // The centre lies on the chord's left normal at h (1 - b^2) / (2 b) from its middle.
                double half = chord / 2;
                Point3D leftNormal = PlaneMath.Scale(PlaneMath.Perp(PlaneMath.Sub(p2, p1)), 1 / chord);
                Point3D center = PlaneMath.Add(PlaneMath.Mid(p1, p2), PlaneMath.Scale(leftNormal, half * (1 - bulge * bulge) / (2 * bulge)));
                double radius = half * (1 + bulge * bulge) / (2 * System.Math.Abs(bulge));
                double a1 = PlaneMath.Angle(center, p1);
                double a2 = PlaneMath.Angle(center, p2);
                if (bulge > 0)
                {
                    AddArc(t, center, radius, a1, PlaneMath.Normalize(a2 - a1));
                }
                else
                {
                    AddArc(t, center, radius, a2, PlaneMath.Normalize(a1 - a2));
                }
            }
        }

        /// <summary>An arc counterclockwise from start over sweep; a sweep of 0 is a full circle.</summary>
        private void AddArc(Transform t, Point3D center, double radius, double start, double sweep)
        {
            if (sweep <= 0)
            {
                sweep = 2 * System.Math.PI;
            }

            var angles = new List<double> { start, start + sweep };
            // Where the transformed x or y coordinate is extreme along the circle.
            double ax = System.Math.Atan2(t.M12, t.M11);
            double ay = System.Math.Atan2(t.M22, t.M21);
            foreach (double a in new[] { ax, ax + System.Math.PI, ay, ay + System.Math.PI })
            {
                if (PlaneMath.Normalize(a - start) <= sweep)
                {
                    angles.Add(a);
                }
            }

            foreach (double a in angles)
            {
                Update(t, PlaneMath.Polar(center, radius, a));
            }
        }

        private void AddText(DxfText text, Transform t)
        {
            double h = text.Height;
            double w = CharacterWidth * h * VisibleLength(text.Text);
            TextHorizontalAlignment horizontal = text.HorizontalAlignment;
            TextVerticalAlignment vertical = text.VerticalAlignment;
            Point3D anchor;
            double angle = text.Rotation;
            double x0, y0;

            if (horizontal == TextHorizontalAlignment.Aligned || horizontal == TextHorizontalAlignment.Fit)
            {
                // The text fills the span between the two points.
                anchor = text.AlignmentPoint1;
                angle = PlaneMath.Angle(text.AlignmentPoint1, text.AlignmentPoint2);
                w = PlaneMath.Distance(text.AlignmentPoint1, text.AlignmentPoint2);
                x0 = 0;
                y0 = 0;
            }
            else
            {
                bool atFirstPoint = horizontal == TextHorizontalAlignment.Left && vertical == TextVerticalAlignment.Baseline;
                anchor = atFirstPoint ? text.AlignmentPoint1 : text.AlignmentPoint2;
                switch (horizontal)
                {
                    case TextHorizontalAlignment.Center:
                    case TextHorizontalAlignment.Middle:
                        x0 = -w / 2;
                        break;
                    case TextHorizontalAlignment.Right:
                        x0 = -w;
                        break;
                    default:
                        x0 = 0;
                        break;
                }

                if (horizontal == TextHorizontalAlignment.Middle || vertical == TextVerticalAlignment.Middle)
                {
                    y0 = -h / 2;
                }
                else if (vertical == TextVerticalAlignment.Top)
                {
                    y0 = -h;
                }
                else
                {
                    y0 = 0;
                }
            }

            AddBox(t, anchor, angle, x0, y0, w, h);
        }

        private void AddMText(DxfMText mtext, Transform t)
        {
            string[] lines = (mtext.Text ?? string.Empty).Split(new[] { "\\P", "\n" }, System.StringSplitOptions.None);
            int longest = 0;
            foreach (string line in lines)
            {
                longest = System.Math.Max(longest, VisibleLength(line));
            }

            double h = mtext.Height;
            double w = CharacterWidth * h * longest;
            double totalHeight = h * (1 + (lines.Length - 1) * 5.0 / 3.0);
            int column = ((int)mtext.AttachmentPoint - 1) % 3;
            int row = ((int)mtext.AttachmentPoint - 1) / 3;
            double x0 = column == 0 ? 0 : column == 1 ? -w / 2 : -w;
            double y0 = row == 0 ? -totalHeight : row == 1 ? -totalHeight / 2 : 0;
            AddBox(t, mtext.InsertionPoint, 0, x0, y0, w, totalHeight);
        }

        /// <summary>The rectangle [x0, x0 + w] x [y0, y0 + h], turned by angle about anchor.</summary>
        private void AddBox(Transform t, Point3D anchor, double angle, double x0, double y0, double w, double h)
        {
            double cos = System.Math.Cos(angle), sin = System.Math.Sin(angle);
            foreach (double x in new[] { x0, x0 + w })
            {
                foreach (double y in new[] { y0, y0 + h })
                {
                    Update(t, new Point3D(anchor.X + x * cos - y * sin, anchor.Y + x * sin + y * cos, anchor.Z));
                }
            }
        }

        /// <summary>Characters shown; a "%%x" code such as %%d counts as one.</summary>
        private static int VisibleLength(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return 0;
            }

            int count = 0;
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '%' && i + 2 < text.Length && text[i + 1] == '%')
                {
                    i += 2;
                }

                count++;
            }

            return count;
        }

        private static Point3D ToPoint3D(Point2D p)
        {
            return new Point3D(p.X, p.Y, 0);
        }
    }

    /// <summary>
    /// An affine map that turns about the Z axis and scales: x' = M11 x + M12 y + Tx,
    /// y' = M21 x + M22 y + Ty, z' = Sz z + Tz.
    /// </summary>
    internal struct Transform
    {
        internal double M11, M12, M21, M22, Tx, Ty, Sz, Tz;

        internal static Transform Identity
        {
            get { return new Transform { M11 = 1, M22 = 1, Sz = 1 }; }
        }

        /// <summary>Block coordinates to the coordinates the insert lies in.</summary>
        internal static Transform Insert(DxfInsert insert)
        {
            double cos = System.Math.Cos(insert.Rotation), sin = System.Math.Sin(insert.Rotation);
            Vector3D s = insert.ScaleFactor;
            Point3D b = insert.Block.BasePoint;
            Point3D p = insert.InsertionPoint;
            var t = new Transform
            {
                M11 = cos * s.X,
                M12 = -sin * s.Y,
                M21 = sin * s.X,
                M22 = cos * s.Y,
                Sz = s.Z,
            };
            t.Tx = p.X - (t.M11 * b.X + t.M12 * b.Y);
            t.Ty = p.Y - (t.M21 * b.X + t.M22 * b.Y);
            t.Tz = p.Z - t.Sz * b.Z;
            return t;
        }

        internal Point3D Apply(Point3D p)
        {
            return new Point3D(M11 * p.X + M12 * p.Y + Tx, M21 * p.X + M22 * p.Y + Ty, Sz * p.Z + Tz);
        }

        /// <summary>This map applied after inner.</summary>
        internal Transform After(Transform inner)
        {
            return new Transform
            {
                M11 = M11 * inner.M11 + M12 * inner.M21,
                M12 = M11 * inner.M12 + M12 * inner.M22,
                M21 = M21 * inner.M11 + M22 * inner.M21,
                M22 = M21 * inner.M12 + M22 * inner.M22,
                Tx = M11 * inner.Tx + M12 * inner.Ty + Tx,
                Ty = M21 * inner.Tx + M22 * inner.Ty + Ty,
                Sz = Sz * inner.Sz,
                Tz = Sz * inner.Tz + Tz,
            };
        }
    }
}
