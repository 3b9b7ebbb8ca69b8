namespace WPSMaker.Domain.JointDesign.Component {
    using System.Collections.Generic;
    using System.Xml.Serialization;

    using WPSMaker.Domain.JointDesign.Dimension;
    using WPSMaker.Domain.JointDesign.Segment;
    using WPSMaker.Util;

    using WW.Cad.Model;
    using WW.Cad.Model.Entities;
    using WW.Cad.Model.Tables;
    using WW.Math;

    /// <summary>
    /// The basis for all component descriptions.
    /// </summary>
    [System.Serializable]
    [XmlInclude(typeof(DUComponent))]
    [XmlInclude(typeof(PlateComponent))]
    [XmlInclude(typeof(UComponent))]
    [XmlInclude(typeof(XComponent))]
    [XmlInclude(typeof(CornerWeldOpenPlateComponent))]
    [XmlInclude(typeof(FlangedPlateComponent))]
    [XmlInclude(typeof(IComponent))]
    [XmlInclude(typeof(PipeComponent))]
    [XmlInclude(typeof(YComponent))]
    public class ComponentBase {
        /// <summary>
        /// The dimension incr fact.
        /// </summary>
        [XmlIgnore]
        protected const double DIM_INCR_FACT = 0.2;

        /// <summary>
        /// The height of the label text with respect to the thickness of the component.
        /// </summary>
        protected const double labelTextHeightFactor = 5.0;

        /// <summary>
        /// The horizontal length of the component.
        /// </summary>
        [XmlIgnore]
        private float horizontalLineLength;

        /// <summary>
        /// Component dimensions
        /// </summary>
        protected List<IDimension> dimensions;

        /// <summary>
        /// Label position
        /// </summary>
        protected System.Drawing.PointF labelPosition;

        /// <summary>
        /// List of segments
        /// </summary>
        protected List<ISegment> segments;

        /// <summary>
        /// Initializes a new instance of the <see cref="ComponentBase"/> class.
        /// </summary>
        public ComponentBase() {
            this.horizontalLineLength = 10f;
            this.Segments = new List<ISegment>();
            this.LabelPosition = new System.Drawing.PointF();
            this.Dimensions = new List<IDimension>();
            // Dirty starts true so the first read of the geometry runs Create in the subclass.
            this.Dirty = true;
        }

        /// <summary>
        /// Gets or sets the component's dimensions
        /// </summary>
        [XmlIgnore]
        public virtual List<IDimension> Dimensions {
            get {
                // Reading any of Dimensions, LabelPosition or Segments rebuilds the geometry when
                // a property change has set Dirty.
                if (this.Dirty) {
                    Create();
                }

                return dimensions;
            }

            protected set {
                this.dimensions = value;
            }
        }

        /// <summary>
        /// Gets or sets the length of the horizontal line.
        /// </summary>
        /// <value>
        ///   <para>If the entire thickness is a arc then this is the distance of the center of the arc to the left of the origin.</para>
        ///   <para>If it is a line then it is the length of the line.</para>
        ///   <para>This is a <see cref="float"/>.</para>
        /// </value>
        public float HorizontalLineLength {
            get {
                return this.horizontalLineLength;
            }

            set {
                if (this.horizontalLineLength != value) {
                    this.horizontalLineLength = value;
                    this.Dirty = true;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the geometry is dirty
        /// </summary>
        [XmlIgnore]
        protected bool Dirty { get; set; }

        /// <summary>
        /// Gets the position of the text.
        /// </summary>
        /// <value>
        ///   The position of the text.
        /// </value>
        [XmlIgnore]
        public virtual System.Drawing.PointF LabelPosition {
            get {
                if (this.Dirty) {
                    Create();
                }

                return this.labelPosition;
            }

            protected set {
                this.labelPosition = value;
            }
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the number.
        /// </summary>
        /// <value>
        /// The number.
        /// </value>
        public int Number { get; set; }

        /// <summary>
        /// Gets or sets the segments that comprise the outline of the component
        /// </summary>
        [XmlIgnore]
        public virtual List<ISegment> Segments {
            get {
                if (this.Dirty) {
                    Create();
                }

                return this.segments;
            }

            protected set {
                this.segments = value;
            }
        }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        /// <value>
        /// The type.
        /// </value>
        public ComponentType Type { get; set; }

        /// <summary>
        /// Computes the bounding box.
        /// </summary>
        /// <returns>The bounding box.</returns>
        public BoundingBox3 ComputeBoundingBox() {
            var bBox = new BoundingBox3();
            foreach (var segment in Segments) {
                segment.UpdateBoundingBox(bBox);
            }

            return bBox;
        }

        /// <summary>
        /// Converts to dxf.
        /// </summary>
        /// <param name="model">The model.</param>
        /// <param name="dataLayer">The data layer.</param>
        /// <param name="dimensionLayer">The dimension layer.</param>
        /// <param name="fontSizeFactor">The font size factor.</param>
        /// <param name="displayDimensions">if set to <c>true</c> then display the dimensions.</param>
        /// <returns>The dxf block with name Name.</returns>
        public DxfBlock ConvertToDxf(
                DxfModel model,
                DxfLayer dataLayer,
                DxfLayer dimensionLayer,
                double fontSizeFactor,
                bool displayDimensions) {
            // The block name joins Name and Number, for example "YComponent1", so components of
            // one type need different numbers to get different block names.
            var block = new DxfBlock(Name + Number);
            foreach (var segment in Segments) {
                var entity = segment.ConvertToDxf(model);
                entity.Layer = dataLayer;
                block.Entities.Add(entity);
            }

            if (displayDimensions) {
                foreach (var dimension in Dimensions) {
                    var entity = dimension.ConvertToDxf(model);
                    entity.Layer = dimensionLayer;
                    block.Entities.Add(entity);
                }
            }

            var label = "Label";

            // Ensure that the text style exists.
            if (!model.TextStyles.Contains(label)) {
                var textStyle = new DxfTextStyle(label, "txt.shx");
                model.TextStyles.Add(textStyle);
            }

            // Add label
            var location = new Point3D(LabelPosition.X, LabelPosition.Y, 0);
            var text = new DxfText();
            text.AlignmentPoint1 = location;
            text.AlignmentPoint2 = location;
            text.Text = System.Convert.ToString(Number);
            text.HorizontalAlignment = TextHorizontalAlignment.Center;
            text.VerticalAlignment = TextVerticalAlignment.Middle;
            // The label height scales with the caller's factor; a factor of 0.5 gives 2.5 drawing
            // units.
            text.Height = labelTextHeightFactor * fontSizeFactor;
            text.Style = model.TextStyles[label];
            block.Entities.Add(text);
            return block;
        }

        /// <summary>
        /// Manipulates the specified alpha.
        /// </summary>
        /// <param name="alpha">The alpha.</param>
        /// <param name="delta">The delta.</param>
        /// <param name="a">A.</param>
        /// <param name="b">The b.</param>
        /// <param name="c">The c.</param>
        /// <returns>The new shape.</returns>
        public ComponentBase Manipulate(
                double alpha,
                System.Drawing.PointF delta,
                double a,
                double b,
                double c) {
            var result = this;
            // Mirroring is skipped when all three line coefficients are zero, since that triple
            // does not describe a line; rotation and translation always run, in that order.
            if ((a != 0) || (b != 0) || (c != 0)) {
                result = result.Mirror(a, b, c);
            }

            result = result.Rotate(alpha);
            result = result.Translate(delta);
            return result;
        }

        /// <summary>
        /// Mirrors the specified a.
        /// </summary>
        /// <param name="a">The a.</param>
        /// <param name="b">The b.</param>
        /// <param name="c">The c.</param>
        /// <returns>The result.</returns>
        public ComponentBase Mirror(double a, double b, double c) {
            // The result is a plain ComponentBase holding copies of the transformed geometry. Its
            // Create does nothing, and the parameters of the subclass are not carried over.
            var result = new ComponentBase();
            result.Name = Name;
            result.Number = Number;
            result.Type = Type;
            foreach (ISegment segment in Segments) {
                result.Segments.Add(segment.Mirror(a, b, c));
            }

            foreach (var dimension in Dimensions) {
                result.Dimensions.Add(dimension.Mirror(a, b, c));
            }

            // The label position is transformed with the same line as the segments, so it stays at
            // the same place relative to the outline.
            result.LabelPosition = LabelPosition.Mirror(a, b, c);
            return result;
        }

        /// <summary>
        /// Rotates the specified angle.
        /// </summary>
        /// <param name="alpha">The angle.</param>
        /// <returns>The result.</returns>
        public ComponentBase Rotate(double alpha) {
            var result = new ComponentBase();
            result.Name = Name;
            result.Number = Number;
            result.Type = Type;
            foreach (ISegment segment in Segments) {
                result.Segments.Add(segment.Rotate(alpha));
            }

            foreach (var dimension in Dimensions) {
                result.Dimensions.Add(dimension.Rotate(alpha));
            }

            result.LabelPosition = LabelPosition.Rotate(alpha);
            return result;
        }

        /// <summary>
        /// Translates the specified d.
        /// </summary>
        /// <param name="delta">The delta.</param>
        /// <returns>The result.</returns>
        public ComponentBase Translate(System.Drawing.PointF delta) {
            var result = new ComponentBase();
            result.Name = Name;
            result.Number = Number;
            result.Type = Type;
            foreach (ISegment segment in Segments) {
                result.Segments.Add(segment.Translate(delta));
            }

            foreach (var dimension in Dimensions) {
                result.Dimensions.Add(dimension.Translate(delta));
            }

            result.LabelPosition = LabelPosition.Translate(delta);
            return result;
        }

        /// <summary>
        /// Updates the bounding box.
        /// </summary>
        /// <param name="boundingBox3">The bounding box3.</param>
        /// <returns>The new bounding box.</returns>
        public BoundingBox3 UpdateBoundingBox(BoundingBox3 boundingBox3) {
            foreach (var segment in Segments) {
                segment.UpdateBoundingBox(boundingBox3);
            }

            return boundingBox3;
        }

        /// <summary>
        /// Adjusts the angular dimension.
        /// </summary>
        /// <param name="thickness">The thickness.</param>
        /// <returns>The adjusted angular dimension.</returns>
        protected double AdjustAngularDimension(double thickness) {
            // The extra radius is 0.2 times the thickness, but at least 0.2 times the label text
            // factor of 5; a thickness of 3 gives 1.0 and a thickness of 20 gives 4.0.
            return DIM_INCR_FACT * System.Math.Max(thickness, labelTextHeightFactor);
        }

        /// <summary>
        /// Creates the segments and dimensions.
        /// </summary>
        protected virtual void Create() {
        }

        /// <summary>
        /// Determines whether the geometry is valid.
        /// </summary>
        /// <returns><c>true</c> if the geometry is valid; otherwise, <c>false</c>.</returns>
        protected virtual bool IsValidGeometry() {
            return true;
        }
    }
}
