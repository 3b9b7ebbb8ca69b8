/*
 * Describes a butt weld joint made of two edge-preparation components whose allowed type pairings
 * are fixed in a list. SetDefaultComponent builds a preset component for a requested type and
 * passes it to the base SetComponent for the given slot. Gap and DeltaY drive two overrides.
 * SetComponentTransformations pushes the components apart horizontally and offsets them vertically
 * in opposite directions. AddAdditionalDimensions rebuilds the dimension list with one measurement
 * for each of these values that is not zero.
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
    public class ButtWeldDesign : DesignBase
    {
        private readonly List<Tuple<ComponentType, ComponentType>> possibleCombinations =
            new List<Tuple<ComponentType, ComponentType>>
                       {
                           new Tuple<ComponentType, ComponentType>(ComponentType.I, ComponentType.I),
                           new Tuple<ComponentType, ComponentType>(ComponentType.I, ComponentType.Y),
                           new Tuple<ComponentType, ComponentType>(ComponentType.I, ComponentType.X),
                           new Tuple<ComponentType, ComponentType>(ComponentType.I, ComponentType.U),
                           new Tuple<ComponentType, ComponentType>(ComponentType.I, ComponentType.DU),
                           new Tuple<ComponentType, ComponentType>(ComponentType.Y, ComponentType.Y),
                           new Tuple<ComponentType, ComponentType>(ComponentType.Y, ComponentType.U),
                           new Tuple<ComponentType, ComponentType>(ComponentType.X, ComponentType.X),
                           new Tuple<ComponentType, ComponentType>(ComponentType.X, ComponentType.DU),
                           new Tuple<ComponentType, ComponentType>(ComponentType.U, ComponentType.U),
                           new Tuple<ComponentType, ComponentType>(ComponentType.DU, ComponentType.DU)
                       };

        /// <summary>
        /// With Gap and DeltaY at zero, the components have no offset and no gap or offset
        /// dimension is produced.
        /// </summary>
        public ButtWeldDesign()
            : base(DesignType.ButtWeld)
        {
            Gap = 0;
            DeltaY = 0;
        }

        public double DeltaY { get; set; }
        public double Gap { get; set; }

        /// <summary>
        /// Excluded from XML serialization because the list is fixed by the class; the getter
        /// returns the instance's own list, not a copy.
        /// </summary>
        [XmlIgnore]
        public override List<Tuple<ComponentType, ComponentType>> PossibleCombinations
        {
            get { return possibleCombinations; }
        }

        /// <summary>
        /// Every preset has a thickness of 40, and its angles are given in degrees and converted to
        /// radians. A type with no case leaves component null, and that null is still passed to
        /// SetComponent.
        /// </summary>
        public override void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            ComponentBase component = null;
            switch (type)
            {
                case ComponentType.DU:
                    component = new DUComponent
                                {
                                    Thickness = 40,
                                    Center = 20,
                                    BottomAngle = AngleOperations.DegreeToRad(25),
                                    TopAngle = AngleOperations.DegreeToRad(30),
                                    BottomRadius = 5,
                                    TopRadius = 5,
                                    Face = 2
                                };
                    break;

                case ComponentType.U:
                    component = new UComponent
                                {
                                    Thickness = 40,
                                    TopAngle = AngleOperations.DegreeToRad(25),
                                    TopRadius = 5,
                                    Face = 2
                                };
                    break;

                case ComponentType.X:
                    component = new XComponent
                                {
                                    Thickness = 40,
                                    TopAngle = AngleOperations.DegreeToRad(25),
                                    BottomAngle = AngleOperations.DegreeToRad(30),
                                    Face = 2,
                                    Center = 20
                                };
                    break;

                case ComponentType.Y:
                    component = new YComponent
                                {
                                    Thickness = 40,
                                    TopAngle = AngleOperations.DegreeToRad(25),
                                    Face = 2
                                };
                    break;

                case ComponentType.I:
                    component = new IComponent
                                {
                                    Thickness = 40,
                                    BevelAngle = 0,
                                    Width = 30
                                };
                    break;

                default:
                    component = null;
                    break;
            }

            SetComponent(component, componentNumber);
        }

        /// <summary>
        /// Clears Dimensions first, so repeated calls rebuild the list instead of appending
        /// duplicates.
        /// </summary>
        protected override void AddAdditionalDimensions()
        {
            Dimensions.Clear();

            // For a positive Gap, the gap dimension spans -Gap/2 to Gap/2 on the x axis, and Above
            // false puts its line at y = -Distance, below the joint. Distance clears the lower
            // bounding-box Corner1.Y by 2. For example, Corner1.Y values of -40 and -20 give delta
            // 40 and a line at y = -42. If either component is missing, delta stays 0.
            if (!Gap.EqualsEpsilon(0.0001))
            {
                double delta = 0;
                if (Component1 != null && Component2 != null)
                {
                    delta = Math.Abs(Math.Min(Component1.ComputeBoundingBox().Corner1.Y,
                                              Component2.ComputeBoundingBox().Corner1.Y));
                }

                var d = new AlignedDimension();
                d.Point1 = new PointF(-0.5f*(float) Gap, 0);
                d.Point2 = new PointF(0.5f*(float) Gap, 0);
                d.Above = false;
                d.Distance = delta + 2;

                Dimensions.Add(d);
            }

            // For a positive DeltaY, this vertical dimension runs from -DeltaY/2 to DeltaY/2. With
            // Above true its line lands at x = -(Gap/2 + alignedDimensionDistance); for example,
            // Gap 2 gives x = -5.
            if (!DeltaY.EqualsEpsilon(0.0001))
            {
                var d = new AlignedDimension();
                d.Point1 = new PointF(0, -0.5f*(float) DeltaY);
                d.Point2 = new PointF(0, 0.5f*(float) DeltaY);
                d.Above = true;
                d.Distance = 0.5*Gap + DimensionFormat.alignedDimensionDistance;

                Dimensions.Add(d);
            }
        }

        /// <summary>
        /// The base call runs first, so the assignments that follow take precedence over any values
        /// it set.
        /// </summary>
        protected override void SetComponentTransformations()
        {
            base.SetComponentTransformations();
            A2 = 1;
            // Component 1 moves left and up and component 2 moves right and down, each by half of
            // Gap and half of DeltaY. They end up Gap apart horizontally and DeltaY apart
            // vertically, symmetric about the origin where both dimensions are anchored.
            Translation1 = new PointF(-0.5f*(float) Gap, 0.5f*(float) DeltaY);
            Translation2 = new PointF(0.5f*(float) Gap, -0.5f*(float) DeltaY);
        }
    }
}
