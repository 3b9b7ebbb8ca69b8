using System;
using System.Collections.Generic;
using System.Linq;
using WPSMaker.Domain.JointDesign.Dimension;
using System.Xml.Serialization;
using WPSMaker.Domain.JointDesign.Component;
using System.Windows;
using System.Drawing;
using WW.Cad.Model;
using WW.Cad.Drawing;
using WW.Cad.Base;
using WW.Cad.Model.Tables;
using WW.Cad.Model.Entities;
using WW.Cad.IO;

namespace WPSMaker.Domain.JointDesign.Design
{
    /// <summary>
    /// Every concrete design must be listed here so the XML serializer can write and read a
    /// DesignBase reference as its actual subtype.
    /// </summary>
    [XmlInclude(typeof(ButtWeldDesign))]
    [XmlInclude(typeof(FilletWeldDesign))]
    [XmlInclude(typeof(CornerWeldDesign))]
    [XmlInclude(typeof(FlangedWeldDesign))]
    [XmlInclude(typeof(OverlapWeldDesign))]
    [Serializable]
    public abstract class DesignBase
    {
        /// <summary>
        /// Backing fields; the public setters drop any component whose type does not pair with the
        /// other component.
        /// </summary>
        private ComponentBase component1;
        private ComponentBase component2;

        /// <summary>
        /// Gets the possible combinations of the components for this design.
        /// </summary>
        [XmlIgnore]
        public abstract List<Tuple<ComponentType, ComponentType>> PossibleCombinations { get; }

        /// <summary>
        /// Dimensions starts empty and is filled by subclasses through AddAdditionalDimensions.
        /// </summary>
        public DesignBase(DesignType type)
        {
            this.Dimensions = new List<IDimension>();
            this.JointDesignType = type;
        }
        /// <summary>
        /// Sets the default for a component.
        /// </summary>
        /// <param name="type"></param>
        /// <param name="componentNumber"></param>
        public abstract void SetDefaultComponent(ComponentType type, int componentNumber);

        /// <summary>
        /// Cached canvas size. Used during the geometric bounding box
        /// computation.
        /// </summary>
        [XmlIgnore]
        public System.Windows.Point CanvasSize { get; private set; }
        /// <summary>
        /// Each component type gets its own element name with a "_1" suffix, so the serializer can
        /// tell the first slot from the second one, which uses "_2".
        /// </summary>
        [XmlElement(typeof(DUComponent), ElementName = "DUComponent_1")]

        [XmlElement(typeof(PlateComponent), ElementName = "PlateComponent_1")]
        [XmlElement(typeof(UComponent), ElementName = "UComponent_1")]
        [XmlElement(typeof(XComponent), ElementName = "XComponent_1")]
        [XmlElement(typeof(YComponent), ElementName = "YComponent_1")]
        [XmlElement(typeof(IComponent), ElementName = "IComponent_1")]
        [XmlElement(typeof(CornerWeldOpenPlateComponent), ElementName = "CornerWeldOpenPlateComponent_1")]
        [XmlElement(typeof(FlangedPlateComponent), ElementName = "FlangedPlateComponent_1")]
        [XmlElement(typeof(PipeComponent), ElementName = "PipeComponent_1")]
        public ComponentBase Component1
        {
            get
            {
                return component1;
            }
            set
            {
                // A rejected value is ignored without an error and the previous component is kept;
                // null is always accepted and clears the slot.
                if (value != null)
                {
                    // Error checking, valid weld?
                    ComponentType type1 = value.Type;
                    // With no second component, only the one-sided check runs: the type must
                    // appear in some allowed pairing.
                    ComponentType? type2 = Component2 == null ? null : (ComponentType?)Component2.Type;
                    if (this.IsValidCombination(type1, type2))
                        this.component1 = value;
                }
                else this.component1 = value;
            }
        }
        /// <summary>
        /// Same element names as Component1 but with "_2", so both slots can hold the same
        /// component type.
        /// </summary>
        [XmlElement(typeof(DUComponent), ElementName = "DUComponent_2")]

        [XmlElement(typeof(PlateComponent), ElementName = "PlateComponent_2")]
        [XmlElement(typeof(UComponent), ElementName = "UComponent_2")]
        [XmlElement(typeof(XComponent), ElementName = "XComponent_2")]
        [XmlElement(typeof(YComponent), ElementName = "YComponent_2")]
        [XmlElement(typeof(IComponent), ElementName = "IComponent_2")]
        [XmlElement(typeof(CornerWeldOpenPlateComponent), ElementName = "CornerWeldOpenPlateComponent_2")]
        [XmlElement(typeof(FlangedPlateComponent), ElementName = "FlangedPlateComponent_2")]
        [XmlElement(typeof(PipeComponent), ElementName = "PipeComponent_2")]
        public ComponentBase Component2
        {
            get
            {
                return component2;
            }
            set
            {
                if (value != null)
                {
                    // Error checking, valid weld?
                    ComponentType type1 = value.Type;
                    // The check is symmetric, so passing the new value first and the other slot
                    // second gives the same answer as the reverse order.
                    ComponentType? type2 = Component1 == null ? null : (ComponentType?)Component1.Type;
                    if (this.IsValidCombination(type1, type2))
                        this.component2 = value;
                }
                else this.component2 = value;
            }
        }
        [XmlIgnore]
        public double DimensioningFontSize
        {
            get;
            set;
        }
        /// <summary>
        /// Gets all the dimensions of this joint design.
        /// </summary>
        [XmlIgnore]
        public List<IDimension> Dimensions { get; private set; }
        public DesignType JointDesignType { get; set; }
        /// <summary>
        /// Gets the manipulated properties of the first component and translated/rotate it.
        /// Uses the component's manipulate utility.
        /// </summary>
        [XmlIgnore]
        public ComponentBase ResultComponent1
        {
            get
            {
                // Manipulate uses the cached Angle, Translation and A/B/C values, so these are
                // current only after SetComponentTransformations has run.
                if (this.Component1 != null)
                    return this.Component1.Manipulate(this.Angle1, this.Translation1, A1, B1, C1);
                else return null;
            }
        }
        /// <summary>
        /// Gets the manipulated properties of the second component and translated/rotate it.
        /// Uses the component's manipulate utility.
        /// </summary>
        [XmlIgnore]
        public ComponentBase ResultComponent2
        {
            get
            {
                if (this.Component2 != null)
                    return this.Component2.Manipulate(this.Angle2, this.Translation2, A2, B2, C2);
                else return null;
            }
        }
        /// <summary>
        /// Uses factory pattern to create the appropriate design, given the joint design type.
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public static DesignBase CreateDesign(DesignType type)
        {
            // Any DesignType without a case here makes this return null, and callers must handle
            // that.
            switch (type)
            {
                case(DesignType.ButtWeld):
                    return new ButtWeldDesign();
                case(DesignType.FilletWeld):
                    return new FilletWeldDesign();
                case(DesignType.CornerWeld):
                    return new CornerWeldDesign();
                case(DesignType.OverlapWeld):
                    return new OverlapWeldDesign();
                case(DesignType.FlangedWeld):
                    return new FlangedWeldDesign();
            }
            return null;
        }
        /// <summary>
        /// Computes the bounding box by converting all segments of the used components by an approximating
        /// set of points and computing the mim and max of those points.
        /// </summary>
        /// <returns></returns>
        public BoundingBox3 ComputeBoundingBox()
        {
            // Cache the parameters of all edges
            this.SetComponentTransformations();

            // SetComponentTransformations must run first, or the transforms from an earlier call
            // are used for the bounding box.
            BoundingBox3 ret = new BoundingBox3();
            if (this.Component1 != null)
                this.Component1.Manipulate(this.Angle1, this.Translation1, this.A1, this.B1, this.C1).UpdateBoundingBox(ret);
            if (this.Component2 != null)
                this.Component2.Manipulate(this.Angle2, this.Translation2, this.A2, this.B2, this.C2).UpdateBoundingBox(ret);
            return ret;
        }
        /// <summary>
        /// Computes the bounding box of the first component by converting all segments of the used components by an approximating
        /// set of points and computing the mim and max of those points.
        /// </summary>
        /// <returns></returns>
        public BoundingBox3 ComputeBoundingBox1()
        {
            // Cache the parameters of all edges
            this.SetComponentTransformations();

            BoundingBox3 ret = new BoundingBox3();
            if (this.Component1 != null)
                this.Component1.Manipulate(this.Angle1, this.Translation1, this.A1, this.B1, this.C1).UpdateBoundingBox(ret);
            return ret;
        }
        /// <summary>
        /// Computes the bounding box of the second component by converting all segments of the used components by an approximating
        /// set of points and computing the mim and max of those points.
        /// </summary>
        /// <returns></returns>
        public BoundingBox3 ComputeBoundingBox2()
        {
            // Cache the parameters of all edges
            this.SetComponentTransformations();

            BoundingBox3 ret = new BoundingBox3();
            if (this.Component2 != null)
                this.Component2.Manipulate(this.Angle2, this.Translation2, this.A2, this.B2, this.C2).UpdateBoundingBox(ret);
            return ret;
        }
        /// <summary>
        /// Builds a DXF model of both components, plus design-level dimensions when
        /// displayDimensions is true.
        /// </summary>
        public DxfModel GetDxf(bool displayDimensions)
        {
            // adjust text height according to drawing scale
            double fontSizeFactor = Util.CalcDxfCanvasAdjustFactor(this.CanvasSize, this.ComputeBoundingBox());
            DxfModel model = new DxfModel();
            // Text height grows with the drawing scale and is relative to a base font size of 8;
            // for example, factor 2 and font size 8 give a height of 3.0.
            model.DefaultDimensionStyle.TextHeight = DimensionFormat.textHeight * fontSizeFactor * (this.DimensioningFontSize / 8);
            model.DefaultDimensionStyle.ArrowSize = 3.0 * fontSizeFactor;
            model.DefaultDimensionStyle.Rounding = 0.01;
            model.DefaultDimensionStyle.ZeroHandling = ZeroHandling.SuppressDecimalLeadingAndTrailingZeroes;
            model.DefaultDimensionStyle.ExtensionLineWeight = DimensionFormat.extensionLineWeight;
            model.DefaultDimensionStyle.DimensionLineWeight = DimensionFormat.lineWeight;

            DxfLayer geometryLayer = new DxfLayer("Geometry");
            geometryLayer.LineWeight = 60;
            DxfLayer dimensionLayer = new DxfLayer("Dimension");
            // A negative line weight stands for a DXF lineweight code, such as by-layer or
            // by-block, rather than a real width.
            dimensionLayer.LineWeight = -5;
            // Fill layers list
            model.Layers.Add(geometryLayer);
            model.Layers.Add(dimensionLayer);

            // Cache the parameters of all edges
            this.SetComponentTransformations();
            
            if (this.Component1 != null)
            {
                DxfBlock block = this.ResultComponent1.ConvertToDxf(model, geometryLayer, dimensionLayer, fontSizeFactor, displayDimensions);
                model.Blocks.Add(block);
                DxfInsert insertEntity = new DxfInsert(block);
                model.Entities.Add(insertEntity);
            }
            if (this.Component2 != null)
            {
                DxfBlock block = this.ResultComponent2.ConvertToDxf(model, geometryLayer, dimensionLayer, fontSizeFactor, displayDimensions);
                model.Blocks.Add(block);
                DxfInsert insertEntity = new DxfInsert(block);
                model.Entities.Add(insertEntity);
            }

            if (displayDimensions)
            {
                // This adds to Dimensions without clearing the list first, so every export with
                // dimensions appends the subclass dimensions again.
                this.AddAdditionalDimensions();
                foreach (IDimension discreteDimension in this.Dimensions)
                    model.Entities.Add(discreteDimension.ConvertToDxf(model));
            }
            if (displayDimensions)
                this.AddAdditionalDxfEntities(model, fontSizeFactor);
            return model;
        }
        /// <summary>
        /// Checks if the given combination of the constituent components is valid.
        /// </summary>
        /// <param name="type1"></param>
        /// <param name="type2"></param>
        /// <returns></returns>
        public bool IsValidCombination(ComponentType type1, ComponentType? type2 = null)
        {
            // A given partner type needs an exact pair in either order; with no partner, the type
            // only has to appear somewhere in an allowed pair.
            if (type2 != null)
            {
                // for our purposes at least one component has to be set
                // if so, check if the combination exists
                
                if (this.PossibleCombinations.Count(t => (t.Item1 == type1 && t.Item2 == type2)
                || (t.Item1 == type2 && t.Item2 == type1)) > 0)
                    return true;
            }
            else if (this.PossibleCombinations.Count(t => t.Item1 == type1 || t.Item2 == type1) > 0)
                return true;
            return false;
        }
        public void SetCanvasSize(System.Windows.Point canvasSize)
        {
            this.CanvasSize = canvasSize;
        }
        /// <summary>
        /// Any number other than 1 goes to the second slot. The number is stamped on the component
        /// even when the setter then rejects it.
        /// </summary>
        public void SetComponent(ComponentBase component, int componentNumber)
        {
            if(component != null)
                component.Number = componentNumber;
            if (componentNumber == 1)
                this.Component1 = component;
            else this.Component2 = component;
        }
        /// <summary>
        /// Angle instance (for performance considerations).
        /// </summary>
        [XmlIgnore]
        public double A1 { get; protected set; }
        [XmlIgnore]
        public double A2 { get; protected set; }
        /// <summary>
        /// Angle instance (for performance considerations).
        /// </summary>
        [XmlIgnore]
        public double Angle1 { get; protected set; }
        [XmlIgnore]
        public double Angle2 { get; protected set; }
        [XmlIgnore]
        public double B1 { get; protected set; }
        [XmlIgnore]
        public double B2 { get; protected set; }
        [XmlIgnore]
        public double C1 { get; protected set; }
        [XmlIgnore]
        public double C2 { get; protected set; }
        /// <summary>
        /// Translation instance (for performance considerations).
        /// </summary>
        [XmlIgnore]
        public PointF Translation1 { get; protected set; }
        [XmlIgnore]
        public PointF Translation2 { get; protected set; }

        protected virtual void AddAdditionalDimensions()
        {
        }
        protected virtual void AddAdditionalDxfEntities(DxfModel model, double fontSizeFactor)
        {
        }
        /// <summary>
        /// Sets the angle and translation properties (we don't want to send too much data to the
        /// weld algorithm).
        /// </summary>
        protected virtual void SetComponentTransformations()
        {
            // The base design applies no transform; subclasses override this to position and
            // rotate the two components against each other.
            this.Angle1 = 0;
            this.Angle2 = 0;
            this.Translation1 = new PointF();
            this.Translation2 = new PointF();
            A1 = 0;
            B1 = 0;
            C1 = 0;
            A2 = 0;
            B2 = 0;
            C2 = 0;
        }
    }
}
