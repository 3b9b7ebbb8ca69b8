// Stand-in for PdfSharp.Xps.XpsConverter of the XPS-to-PDF converter library PdfSharp.Xps (not
// available here), written on PDFsharp: it draws the canvases, paths, images and glyph runs of
// each fixed page onto a PDF page of the same size.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Xps.XpsModel;

namespace PdfSharp.Xps
{
    /// <summary>
    /// Renders each fixed page of the chosen document onto a new PDF page of the page's size
    /// through PDFsharp. It walks Canvas, Path and Glyphs elements recursively, saving and
    /// restoring each element's transform and clip around it. Geometry comes from the path markup
    /// parser or from PathFigure elements, and fonts embedded in the package reach PDFsharp through
    /// a process-wide font resolver that Convert installs first. The PdfSharp.Xps library also
    /// renders gradient brushes and opacity, but this stub draws only solid colours and image
    /// brushes. So a gradient fill or stroke is left out, and translucent content comes out opaque.
    /// </summary>
    public static class XpsConverter
    {
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        /// <summary>
        /// Writes the fixed document with the given index of the package as a PDF file, one PDF
        /// page per fixed page, in XPS units (1/96 inch).
        /// </summary>
        public static void Convert(XpsDocument xpsDocument, string pdfFilename, int docIndex)
        {
            XpsFontResolver.Install();
            using (PdfDocument pdfDocument = new PdfDocument())
            {
                foreach (Uri pageUri in xpsDocument.Documents[docIndex])
                {
                    XElement fixedPage = xpsDocument.ReadPart(pageUri);
                    PdfPage pdfPage = pdfDocument.AddPage();
                    pdfPage.Width = XUnit.FromPresentation(Number(fixedPage, "Width", 816));
                    pdfPage.Height = XUnit.FromPresentation(Number(fixedPage, "Height", 1056));
                    using (XGraphics gfx = XGraphics.FromPdfPage(pdfPage, XGraphicsUnit.Presentation))
                    {
                        new PageRenderer(xpsDocument, pageUri, fixedPage, gfx).DrawChildren(fixedPage);
                    }
                }
                pdfDocument.Save(pdfFilename);
            }
        }

        private static double Number(XElement element, string attribute, double fallback)
        {
            XAttribute value = element.Attribute(attribute);
            return value == null ? fallback : double.Parse(value.Value, Invariant);
        }

        /// <summary>
        /// Draws the elements of one fixed page. Opacity, gradients and tiling are left out:
        /// shapes get their solid colours, image brushes their picture.
        /// </summary>
        private class PageRenderer
        {
            private readonly XpsDocument document;
            private readonly Uri pageUri;
            private readonly XGraphics gfx;
            /// <summary>
            /// The entries of the page's resource dictionary, by their x:Key.
            /// </summary>
            private readonly Dictionary<string, XElement> resources;

            public PageRenderer(XpsDocument document, Uri pageUri, XElement fixedPage, XGraphics gfx)
            {
                this.document = document;
                this.pageUri = pageUri;
                this.gfx = gfx;
                resources = fixedPage.Elements().Where(e => e.Name.LocalName == "FixedPage.Resources").Elements()
                    .Where(e => e.Name.LocalName == "ResourceDictionary").Elements()
                    .ToDictionary(e => (string)e.Attributes().First(a => a.Name.LocalName == "Key"));
            }

            public void DrawChildren(XElement parent)
            {
                foreach (XElement child in parent.Elements())
                {
                    switch (child.Name.LocalName)
                    {
                        case "Canvas":
                            Draw(child, () => DrawChildren(child));
                            break;
                        case "Path":
                            Draw(child, () => DrawPath(child));
                            break;
                        case "Glyphs":
                            Draw(child, () => DrawGlyphs(child));
                            break;
                    }
                }
            }

            /// <summary>
            /// Applies the element's transform and clip around the drawing of the element.
            /// </summary>
            private void Draw(XElement element, Action draw)
            {
                gfx.Save();
                string transform = Property(element, "RenderTransform");
                if (transform != null)
                {
                    gfx.MultiplyTransform(Matrix(transform));
                }
                XGraphicsPath clip = Geometry(element, "Clip");
                if (clip != null)
                {
                    gfx.IntersectClip(clip);
                }
                draw();
                gfx.Restore();
            }

            private void DrawPath(XElement path)
            {
                XGraphicsPath geometry = Geometry(path, "Data");
                if (geometry == null)
                {
                    return;
                }

                XElement imageBrush = PropertyElement(path, "Fill", "ImageBrush");
                if (imageBrush != null)
                {
                    DrawImage(geometry, imageBrush);
                }
                else
                {
                    XBrush fill = Brush(path, "Fill");
                    if (fill != null)
                    {
                        gfx.DrawPath(fill, geometry);
                    }
                }

                XBrush stroke = Brush(path, "Stroke");
                if (stroke is XSolidBrush)
                {
                    string thickness = (string)path.Attribute("StrokeThickness");
                    XPen pen = new XPen(((XSolidBrush)stroke).Color, thickness == null ? 1 : double.Parse(thickness, Invariant));
                    string dashes = (string)path.Attribute("StrokeDashArray");
                    if (dashes != null)
                    {
                        // Both XPS and PDFsharp measure dashes and offset in stroke widths.
                        pen.DashPattern = Numbers(dashes);
                        pen.DashOffset = Number(path, "StrokeDashOffset", 0);
                    }
                    gfx.DrawPath(pen, geometry);
                }
            }

            /// <summary>
            /// The picture fills the brush's viewport, cut to the path.
            /// </summary>
            private void DrawImage(XGraphicsPath geometry, XElement imageBrush)
            {
                // Viewbox, TileMode and Opacity of the brush are ignored here, so the whole
                // picture is stretched once into the viewport. The PdfSharp.Xps library also
                // honours the viewbox and tiles the picture.
                string source = (string)imageBrush.Attribute("ImageSource");
                string viewport = (string)imageBrush.Attribute("Viewport");
                if (source == null || viewport == null)
                {
                    return;
                }
                double[] rect = Numbers(viewport);
                byte[] bytes = document.ReadPartBytes(XpsDocument.Resolve(pageUri, source));

                gfx.Save();
                gfx.IntersectClip(geometry);
                string transform = Property(imageBrush, "Transform");
                if (transform != null)
                {
                    gfx.MultiplyTransform(Matrix(transform));
                }
                using (XImage image = XImage.FromStream(new MemoryStream(bytes)))
                {
                    gfx.DrawImage(image, rect[0], rect[1], rect[2], rect[3]);
                }
                gfx.Restore();
            }

            /// <summary>
            /// The glyph run is drawn from its Unicode text at its origin on the baseline, in the
            /// font embedded in the package; a font that can't be used gives way to Arial.
            /// </summary>
            private void DrawGlyphs(XElement glyphs)
            {
                string text = (string)glyphs.Attribute("UnicodeString");
                XBrush fill = Brush(glyphs, "Fill");
                if (string.IsNullOrEmpty(text) || fill == null)
                {
                    return;
                }
                if (text.StartsWith("{}"))
                {
                    text = text.Substring(2);
                }
                double size = Number(glyphs, "FontRenderingEmSize", 12);
                XPoint origin = new XPoint(Number(glyphs, "OriginX", 0), Number(glyphs, "OriginY", 0));

                string fontUri = (string)glyphs.Attribute("FontUri");
                if (fontUri != null)
                {
                    Uri fontPart = XpsDocument.Resolve(pageUri, fontUri.Split('#')[0]);
                    string family = XpsFontResolver.Register(fontPart, () => document.ReadPartBytes(fontPart));
                    try
                    {
                        gfx.DrawString(text, new XFont(family, size), fill, origin, XStringFormats.BaseLineLeft);
                        return;
                    }
                    catch (Exception)
                    {
                        // An embedded subset PDFsharp can't read; the text is drawn in Arial.
                    }
                }
                try
                {
                    gfx.DrawString(text, new XFont("Arial", size), fill, origin, XStringFormats.BaseLineLeft);
                }
                catch (Exception)
                {
                    // No font at all on this system: the text is left out.
                }
            }

            /// <summary>
            /// A geometry given as attribute (path markup) or as property element holding a
            /// PathGeometry with Figures markup or PathFigure elements.
            /// </summary>
            private XGraphicsPath Geometry(XElement element, string property)
            {
                string markup = (string)element.Attribute(property);
                if (markup != null)
                {
                    return PathMarkup.Parse(markup);
                }
                XElement pathGeometry = PropertyElement(element, property, "PathGeometry");
                if (pathGeometry == null)
                {
                    return null;
                }
                string figures = (string)pathGeometry.Attribute("Figures");
                XGraphicsPath path = figures != null ? PathMarkup.Parse(figures) : new XGraphicsPath();
                if ((string)pathGeometry.Attribute("FillRule") == "NonZero")
                {
                    path.FillMode = XFillMode.Winding;
                }
                foreach (XElement figure in pathGeometry.Elements().Where(e => e.Name.LocalName == "PathFigure"))
                {
                    path.StartFigure();
                    XPoint current = Point(Numbers((string)figure.Attribute("StartPoint")), 0);
                    foreach (XElement segment in figure.Elements())
                    {
                        double[] points = Numbers((string)segment.Attribute("Points") ?? (string)segment.Attribute("Point") ?? "");
                        if (segment.Name.LocalName == "PolyBezierSegment")
                        {
                            for (int i = 0; i + 5 < points.Length; i += 6)
                            {
                                XPoint end = Point(points, i + 4);
                                path.AddBezier(current, Point(points, i), Point(points, i + 2), end);
                                current = end;
                            }
                        }
                        else
                        {
                            for (int i = 0; i + 1 < points.Length; i += 2)
                            {
                                XPoint end = Point(points, i);
                                path.AddLine(current, end);
                                current = end;
                            }
                        }
                    }
                    if ((string)figure.Attribute("IsClosed") == "true")
                    {
                        path.CloseFigure();
                    }
                }
                return path;
            }

            /// <summary>
            /// A solid brush from a colour attribute or a SolidColorBrush property element or
            /// resource; null for none or for other brushes.
            /// </summary>
            private XBrush Brush(XElement element, string property)
            {
                string color = (string)element.Attribute(property);
                // Any brush that is not a SolidColorBrush, such as a linear or radial gradient,
                // gives null here, so the path is not filled or stroked with it. The PdfSharp.Xps
                // library draws gradient brushes as PDF shadings.
                if (color == null || color.StartsWith("{StaticResource "))
                {
                    XElement solid = PropertyElement(element, property, "SolidColorBrush");
                    color = solid == null ? null : (string)solid.Attribute("Color");
                }
                return color == null ? null : new XSolidBrush(Color(color));
            }

            private static XColor Color(string color)
            {
                if (color.StartsWith("sc#"))
                {
                    // scRGB is linear; an approximate gamma of 2.2 brings it back to sRGB.
                    double[] sc = Numbers(color.Substring(3));
                    double[] argb = sc.Length == 4 ? sc : new[] { 1.0, sc[0], sc[1], sc[2] };
                    Func<double, int> channel = v => (int)Math.Round(255 * Math.Pow(Math.Max(0, Math.Min(1, v)), 1 / 2.2));
                    return XColor.FromArgb((int)Math.Round(255 * argb[0]), channel(argb[1]), channel(argb[2]), channel(argb[3]));
                }
                string hex = color.TrimStart('#');
                uint value = uint.Parse(hex, NumberStyles.HexNumber, Invariant);
                return hex.Length == 6 ? XColor.FromArgb((int)(0xFF000000 | value)) : XColor.FromArgb(value);
            }

            /// <summary>
            /// An attribute's value, or the Matrix of a MatrixTransform property element.
            /// </summary>
            private string Property(XElement element, string property)
            {
                string value = (string)element.Attribute(property);
                if (value != null)
                {
                    return value;
                }
                XElement matrixTransform = PropertyElement(element, property, "MatrixTransform");
                return matrixTransform == null ? null : (string)matrixTransform.Attribute("Matrix");
            }

            /// <summary>
            /// The element of the given kind inside the property element "Owner.property", or the
            /// page resource that the attribute "{StaticResource key}" names.
            /// </summary>
            private XElement PropertyElement(XElement element, string property, string kind)
            {
                string value = (string)element.Attribute(property);
                if (value != null && value.StartsWith("{StaticResource "))
                {
                    XElement resource;
                    resources.TryGetValue(value.Substring(16).TrimEnd('}').Trim(), out resource);
                    return resource != null && resource.Name.LocalName == kind ? resource : null;
                }
                XElement propertyElement = element.Elements().FirstOrDefault(e => e.Name.LocalName == element.Name.LocalName + "." + property);
                return propertyElement == null ? null : propertyElement.Elements().FirstOrDefault(e => e.Name.LocalName == kind);
            }

            private static XMatrix Matrix(string matrix)
            {
                double[] m = Numbers(matrix);
                return new XMatrix(m[0], m[1], m[2], m[3], m[4], m[5]);
            }

            private static XPoint Point(double[] numbers, int index)
            {
                return new XPoint(numbers[index], numbers[index + 1]);
            }

            private static double[] Numbers(string text)
            {
                return text.Split(new[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(n => double.Parse(n, Invariant)).ToArray();
            }
        }

        /// <summary>
        /// Reads the abbreviated path syntax of XPS (F, M, L, H, V, C, Q, S, A, Z, absolute and
        /// relative) into a PDFsharp path.
        /// </summary>
        private static class PathMarkup
        {
            private static readonly Regex Token = new Regex(@"[FfMmLlHhVvCcQqSsAaZz]|[-+]?(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?");

            public static XGraphicsPath Parse(string markup)
            {
                XGraphicsPath path = new XGraphicsPath();
                List<string> tokens = Token.Matches(markup).Cast<Match>().Select(m => m.Value).ToList();
                int i = 0;
                char command = 'M';
                XPoint current = new XPoint();
                XPoint start = new XPoint();
                XPoint lastControl = new XPoint();
                Func<double> next = () => double.Parse(tokens[i++], Invariant);

                while (i < tokens.Count)
                {
                    if (char.IsLetter(tokens[i][0]))
                    {
                        command = tokens[i++][0];
                    }
                    bool relative = char.IsLower(command);
                    Func<XPoint> nextPoint = () =>
                    {
                        double x = next(), y = next();
                        return relative ? new XPoint(current.X + x, current.Y + y) : new XPoint(x, y);
                    };

                    switch (char.ToUpperInvariant(command))
                    {
                        case 'F':
                            path.FillMode = next() == 1 ? XFillMode.Winding : XFillMode.Alternate;
                            break;
                        case 'M':
                            path.StartFigure();
                            current = start = nextPoint();
                            // Further pairs after a move are lines.
                            command = relative ? 'l' : 'L';
                            break;
                        case 'L':
                            XPoint lineEnd = nextPoint();
                            path.AddLine(current, lineEnd);
                            current = lineEnd;
                            break;
                        case 'H':
                            XPoint hEnd = new XPoint(relative ? current.X + next() : next(), current.Y);
                            path.AddLine(current, hEnd);
                            current = hEnd;
                            break;
                        case 'V':
                            XPoint vEnd = new XPoint(current.X, relative ? current.Y + next() : next());
                            path.AddLine(current, vEnd);
                            current = vEnd;
                            break;
                        case 'C':
                            XPoint c1 = nextPoint(), c2 = nextPoint(), cEnd = nextPoint();
                            path.AddBezier(current, c1, c2, cEnd);
                            lastControl = c2;
                            current = cEnd;
                            break;
                        case 'S':
                            XPoint s1 = new XPoint(2 * current.X - lastControl.X, 2 * current.Y - lastControl.Y);
                            XPoint s2 = nextPoint(), sEnd = nextPoint();
                            path.AddBezier(current, s1, s2, sEnd);
                            lastControl = s2;
                            current = sEnd;
                            break;
                        case 'Q':
                            // A quadratic curve as the cubic one through the same points.
                            XPoint q = nextPoint(), qEnd = nextPoint();
                            path.AddBezier(current,
                                new XPoint(current.X + 2.0 / 3 * (q.X - current.X), current.Y + 2.0 / 3 * (q.Y - current.Y)),
                                new XPoint(qEnd.X + 2.0 / 3 * (q.X - qEnd.X), qEnd.Y + 2.0 / 3 * (q.Y - qEnd.Y)),
                                qEnd);
                            current = qEnd;
                            break;
                        case 'A':
                            XSize radius = new XSize(next(), next());
                            double rotation = next();
                            bool isLargeArc = next() != 0;
                            XSweepDirection sweep = next() != 0 ? XSweepDirection.Clockwise : XSweepDirection.Counterclockwise;
                            XPoint aEnd = nextPoint();
                            path.AddArc(current, aEnd, radius, rotation, isLargeArc, sweep);
                            current = aEnd;
                            break;
                        case 'Z':
                            path.CloseFigure();
                            current = start;
                            break;
                        default:
                            i++;
                            break;
                    }
                }
                return path;
            }
        }

        /// <summary>
        /// Hands PDFsharp the fonts embedded in the XPS package (obfuscated ones made readable),
        /// each under its part name as family name; other families go to the platform fonts.
        /// </summary>
        private class XpsFontResolver : IFontResolver
        {
            private static readonly Dictionary<string, byte[]> fonts = new Dictionary<string, byte[]>();
            private static bool installed;

            public static void Install()
            {
                if (!installed && GlobalFontSettings.FontResolver == null)
                {
                    GlobalFontSettings.UseWindowsFontsUnderWindows = true;
                    GlobalFontSettings.FontResolver = new XpsFontResolver();
                }
                installed = true;
            }

            public static string Register(Uri fontPart, Func<byte[]> read)
            {
                string family = fontPart.OriginalString;
                if (!fonts.ContainsKey(family))
                {
                    byte[] data = read();
                    if (family.EndsWith(".odttf", StringComparison.OrdinalIgnoreCase))
                    {
                        Deobfuscate(data, Path.GetFileNameWithoutExtension(family));
                    }
                    fonts[family] = data;
                }
                return family;
            }

            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
            {
                if (fonts.ContainsKey(familyName))
                {
                    return new FontResolverInfo(familyName);
                }
                return PlatformFontResolver.ResolveTypeface(familyName, isBold, isItalic);
            }

            public byte[] GetFont(string faceName)
            {
                byte[] data;
                return fonts.TryGetValue(faceName, out data) ? data : null;
            }

            /// <summary>
            /// The first 32 bytes of an obfuscated font are XORed with the GUID of its part name,
            /// its bytes taken from the last to the first.
            /// </summary>
            private static void Deobfuscate(byte[] data, string guidName)
            {
                Guid guid;
                if (!Guid.TryParse(guidName, out guid) || data.Length < 32)
                {
                    return;
                }
                string hex = guid.ToString("N");
                byte[] key = new byte[16];
                for (int i = 0; i < 16; i++)
                {
                    key[i] = System.Convert.ToByte(hex.Substring(i * 2, 2), 16);
                }
                for (int i = 0; i < 32; i++)
                {
                    data[i] ^= key[15 - (i % 16)];
                }
            }
        }
    }
}
