// Stand-in for the outside DXF library's model and table types (namespaces WW.Collections,
// WW.Cad.Base, WW.Cad.Model, WW.Cad.Model.Tables): only what WPSMaker uses, written for this build.
namespace WW.Collections
{
    using System;
    using System.Collections.ObjectModel;

    /// <summary>
    /// A list of named table items (layers, line types, text styles, blocks). Names are unique
    /// and compared without regard to case, as in DXF; adding a second item with a name already
    /// present throws an ArgumentException.
    /// </summary>
    public class NamedCollection<T> : KeyedCollection<string, T> where T : class
    {
        private readonly Func<T, string> nameOf;

        internal NamedCollection(Func<T, string> nameOf)
            : base(StringComparer.OrdinalIgnoreCase)
        {
            this.nameOf = nameOf;
        }

        protected override string GetKeyForItem(T item)
        {
            return nameOf(item);
        }
    }
}

namespace WW.Cad.Base
{
    /// <summary>Zero suppression of dimension values; the numbers are the DXF DIMZIN values.</summary>
    public enum ZeroHandling
    {
        /// <summary>0.50 is shown as .5.</summary>
        SuppressDecimalLeadingAndTrailingZeroes = 12,
    }
}

namespace WW.Cad.Model
{
    using WW.Cad.Model.Entities;
    using WW.Cad.Model.Tables;
    using WW.Collections;

    /// <summary>
    /// A drawing: the model space entities, the blocks they insert and the tables. A new model
    /// holds layer "0", the line types ByBlock, ByLayer and Continuous, the text style
    /// "Standard" and the dimension style "Standard".
    /// </summary>
    public class DxfModel
    {
        public DxfModel()
        {
            Entities = new DxfEntityCollection();
            Blocks = new NamedCollection<DxfBlock>(b => b.Name);
            Layers = new NamedCollection<DxfLayer>(l => l.Name);
            LineTypes = new NamedCollection<DxfLineType>(l => l.Name);
            TextStyles = new NamedCollection<DxfTextStyle>(s => s.Name);
            DefaultDimensionStyle = new DxfDimensionStyle("Standard");

            Layers.Add(new DxfLayer("0"));
            LineTypes.Add(new DxfLineType("ByBlock", new double[0]));
            LineTypes.Add(new DxfLineType("ByLayer", new double[0]));
            LineTypes.Add(new DxfLineType("Continuous", new double[0]));
            TextStyles.Add(new DxfTextStyle("Standard", "txt"));
        }

        /// <summary>The model space entities.</summary>
        public DxfEntityCollection Entities { get; private set; }

        public NamedCollection<DxfBlock> Blocks { get; private set; }

        public NamedCollection<DxfLayer> Layers { get; private set; }

        public NamedCollection<DxfLineType> LineTypes { get; private set; }

        public NamedCollection<DxfTextStyle> TextStyles { get; private set; }

        /// <summary>The dimension style "Standard", used by every dimension of the model.</summary>
        public DxfDimensionStyle DefaultDimensionStyle { get; private set; }
    }
}

namespace WW.Cad.Model.Tables
{
    using System;
    using System.Globalization;
    using WW.Cad.Base;
    using WW.Cad.Model.Entities;
    using WW.Math;

    public class DxfLayer
    {
        public DxfLayer(string name)
        {
            Name = name;
            LineWeight = -3;
        }

        public string Name { get; private set; }

        /// <summary>In hundredths of a millimetre; -3 is the default line weight.</summary>
        public short LineWeight { get; set; }
    }

    public class DxfLineType
    {
        /// <param name="name">The line type name.</param>
        /// <param name="lengths">The dash pattern: dash lengths positive, gaps negative, dots 0.</param>
        public DxfLineType(string name, double[] lengths)
        {
            Name = name;
            Lengths = (double[])(lengths ?? new double[0]).Clone();
        }

        public string Name { get; private set; }

        /// <summary>The dash pattern: dash lengths positive, gaps negative, dots 0.</summary>
        public double[] Lengths { get; private set; }
    }

    public class DxfTextStyle
    {
        public DxfTextStyle(string name, string fontFilename)
        {
            Name = name;
            FontFilename = fontFilename;
        }

        public string Name { get; private set; }

        public string FontFilename { get; private set; }
    }

    /// <summary>A named group of entities, placed by <see cref="DxfInsert"/>.</summary>
    public class DxfBlock
    {
        public DxfBlock(string name)
        {
            Name = name;
            Entities = new DxfEntityCollection();
        }

        public string Name { get; private set; }

        /// <summary>The block point that an insert places at its insertion point.</summary>
        public Point3D BasePoint { get; set; }

        public DxfEntityCollection Entities { get; private set; }
    }

    /// <summary>
    /// Dimension settings. Sizes are in drawing units, line weights in hundredths of a
    /// millimetre (-2 is ByBlock). The extension line offset and extension, and the text gap,
    /// follow the ISO proportions: ArrowSize / 4, ArrowSize / 2 and TextHeight / 4.
    /// </summary>
    public class DxfDimensionStyle
    {
        internal DxfDimensionStyle(string name)
        {
            Name = name;
            TextHeight = 2.5;
            ArrowSize = 2.5;
            ExtensionLineWeight = -2;
            DimensionLineWeight = -2;
        }

        public string Name { get; private set; }

        public double TextHeight { get; set; }

        public double ArrowSize { get; set; }

        /// <summary>Linear values are rounded to a multiple of this; 0 means no rounding.</summary>
        public double Rounding { get; set; }

        public ZeroHandling ZeroHandling { get; set; }

        public short ExtensionLineWeight { get; set; }

        public short DimensionLineWeight { get; set; }

        internal double ExtensionLineOffset
        {
            get { return ArrowSize / 4; }
        }

        internal double ExtensionLineExtension
        {
            get { return ArrowSize / 2; }
        }

        internal double TextGap
        {
            get { return TextHeight / 4; }
        }

        /// <summary>Decimal places shown: those of Rounding, or 2 without rounding.</summary>
        internal int DecimalPlaces
        {
            get
            {
                if (!(Rounding > 0))
                {
                    return 2;
                }

                for (int places = 0; places < 8; places++)
                {
                    double scaled = Rounding * System.Math.Pow(10, places);
                    if (System.Math.Abs(scaled - System.Math.Round(scaled)) < 1e-9 * System.Math.Max(1, scaled))
                    {
                        return places;
                    }
                }

                return 8;
            }
        }

        internal string FormatLength(double value)
        {
            if (Rounding > 0)
            {
                value = System.Math.Round(value / Rounding) * Rounding;
            }

            return FormatNumber(value);
        }

        /// <summary>An angle in radians, shown in degrees.</summary>
        internal string FormatAngle(double radians)
        {
            return FormatNumber(radians * 180 / System.Math.PI) + "%%d";
        }

        private string FormatNumber(double value)
        {
            string text = value.ToString("F" + DecimalPlaces, CultureInfo.InvariantCulture);
            int zin = (int)ZeroHandling;
            if ((zin & 8) != 0 && text.IndexOf('.') >= 0)
            {
                text = text.TrimEnd('0').TrimEnd('.');
            }

            if ((zin & 4) != 0)
            {
                if (text.StartsWith("0.", StringComparison.Ordinal))
                {
                    text = text.Substring(1);
                }
                else if (text.StartsWith("-0.", StringComparison.Ordinal))
                {
                    text = "-" + text.Substring(2);
                }
            }

            if (text == "-0" || text == "-")
            {
                text = "0";
            }

            return text;
        }
    }

    /// <summary>Per-dimension changes to its dimension style.</summary>
    public class DxfDimensionStyleOverrides
    {
        private double extensionLineOffset;

        internal bool HasExtensionLineOffset { get; private set; }

        /// <summary>Gap between a measured point and the start of its extension line.</summary>
        public double ExtensionLineOffset
        {
            get { return extensionLineOffset; }
            set
            {
                extensionLineOffset = value;
                HasExtensionLineOffset = true;
            }
        }
    }
}
