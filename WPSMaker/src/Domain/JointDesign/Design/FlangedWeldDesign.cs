/*
 * Models a flanged weld of two identical flanged plates, mirrored and separated horizontally by
 * Gap. Thickness and TopRadius are stored here and copied into both components on every set, so
 * both components must already exist as FlangedPlateComponent. SetComponentTransformations moves
 * each part half the gap from the origin, and AddAdditionalDimensions draws a dimension only when
 * Gap is non-zero.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml.Serialization;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;

namespace WPSMaker.Domain.JointDesign.Design
{
    [Serializable]
    public class FlangedWeldDesign : DesignBase
    {
        /// <summary>
        /// Backing fields; each value is also pushed into both components as a float.
        /// </summary>
        private double thickness;
        private double topRadius;
        /// <summary>
        /// The only allowed pairing is two flanged plates.
        /// </summary>
        readonly List<Tuple<ComponentType, ComponentType>> possibleCombinations = new List<Tuple<ComponentType, ComponentType>>
                                                                                  {
                                                                                      new Tuple<ComponentType, ComponentType>(ComponentType.FlangedPlate, ComponentType.FlangedPlate),
                                                                                  };

        public FlangedWeldDesign()
            : base(DesignType.FlangedWeld)
        {
            // Both components must be created before Thickness and TopRadius are assigned, because
            // their setters write into the components.
            SetDefaultComponent(ComponentType.FlangedPlate, 1);
            SetDefaultComponent(ComponentType.FlangedPlate, 2);
            Gap = 0;
            Thickness = 2;
            TopRadius = 2;
        }

        [XmlIgnore]
        public override List<Tuple<ComponentType, ComponentType>> PossibleCombinations
        {
            get { return possibleCombinations; }
        }

        public double Gap { get; set; }

        public double Thickness
        {
            get { return thickness; }
            set
            {
                {
                    // Requires both components to be FlangedPlateComponent; a null or other
                    // component makes this setter fail.
                    thickness = value;
                    ((FlangedPlateComponent)Component1).Thickness = (float)thickness;
                    ((FlangedPlateComponent)Component2).Thickness = (float)thickness;
                }
            }
        }

        public double TopRadius
        {
            get { return topRadius; }
            set
            {
                {
                    topRadius = value;
                    ((FlangedPlateComponent)Component1).TopRadius = (float)topRadius;
                    ((FlangedPlateComponent)Component2).TopRadius = (float)topRadius;
                }
            }
        }

        public override void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            // The type is ignored; each number always gets a flanged plate with a left extension
            // line of 10.
            FlangedPlateComponent component = new FlangedPlateComponent();
            component.LeftExtensionLineLength = 10;
            SetComponent(component, componentNumber);
        }

        protected override void AddAdditionalDimensions()
        {
            Dimensions.Clear();
            // Horizontal dimension centred on the origin, e.g. Gap 4 spans -2 to 2.
            if (!Gap.EqualsEpsilon(0, DoubleExtensions.DefaultEpsilon))
            {
                var gapDimension = new AlignedDimension
                {
                    Point1 = new PointF(-0.5f*(float) Gap, 0f),
                    Point2 = new PointF(0.5f*(float) Gap, 0f),
                    Above = true,
                    Distance = DimensionFormat.alignedDimensionDistance
                };
                Dimensions.Add(gapDimension);
            }
        }
        protected override void SetComponentTransformations()
        {
            base.SetComponentTransformations();
            A2 = 1;
            // Each part moves half the gap outward, so together they move apart by Gap.
            Translation1 = new PointF(-0.5f*(float) Gap, 0f);
            Translation2 = new PointF(0.5f*(float) Gap, 0f);
        }
    }
}
