/*
 * Describes a corner weld of two open plates spread symmetrically about the vertical axis by
 * Angle. A single angular dimension labels that opening, with its arc radius scaled from the
 * plates' thickness.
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
    public class CornerWeldDesign : DesignBase
    {
        private readonly List<Tuple<ComponentType, ComponentType>> possibleCombinations =
            new List<Tuple<ComponentType, ComponentType>>
                       {
                           new Tuple<ComponentType, ComponentType>(ComponentType.CornerWeldOpenPlate, ComponentType.CornerWeldOpenPlate)
                       };

        /// <summary>
        /// SetDefaultComponent ignores its type argument, so both slots receive open-plate
        /// components; Angle starts at a right angle.
        /// </summary>
        public CornerWeldDesign()
            : base(DesignType.CornerWeld)
        {
            SetDefaultComponent(ComponentType.I, 1);
            SetDefaultComponent(ComponentType.I, 2);
            Angle = Math.PI / 2;
        }

        public double Angle { get; set; }

        [XmlIgnore]
        public override List<Tuple<ComponentType, ComponentType>> PossibleCombinations
        {
            get { return possibleCombinations; }
        }

        /// <summary>
        /// Whatever type is requested, this builds a plate 10 thick and 30 wide, with no bevel and
        /// no DeltaX shift.
        /// </summary>
        public override void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            var component = new CornerWeldOpenPlateComponent();
            component.BevelAngle = 0;
            component.Thickness = 10;
            component.Width = 30;
            component.DeltaX = 0;
            SetComponent(component, componentNumber);
        }

        protected override void AddAdditionalDimensions()
        {
            Dimensions.Clear();
            if (!Angle.EqualsEpsilon(0.0001))
            {
                // The arc radius is 1.2 times the thinner plate's thickness, or 5 for a missing
                // plate. Both components must be CornerWeldOpenPlateComponent instances, or the
                // cast throws.
                var d1 = 5d;
                if (Component1 != null)
                {
                    d1 = 1.2*((CornerWeldOpenPlateComponent) Component1).Thickness;
                }
                var d2 = 5d;
                if (Component2 != null)
                {
                    d2 = 1.2 * ((CornerWeldOpenPlateComponent)Component2).Thickness;
                }

                // The points are unit directions turned from +Y by Angle2 and Angle1. For example,
                // Angle pi/2 gives (0.707, 0.707) and (-0.707, 0.707), a 90 degree span.
                var a = new AngularDimension(new PointF(0, 0),
                    new PointF((float)(-Math.Sin(Angle2)), (float)Math.Cos(Angle2)),
                    new PointF((float)(-Math.Sin(Angle1)), (float)Math.Cos(Angle1)));
                a.Radius = Math.Min(d1, d2);
                a.ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap;

                Dimensions.Add(a);
            }
        }

        protected override void SetComponentTransformations()
        {
            base.SetComponentTransformations();
            A2 = 1;
            // Splits Angle evenly on either side of the vertical; AddAdditionalDimensions reads
            // these halves back to place its angular dimension.
            Angle1 = 0.5*Angle;
            Angle2 = -0.5*Angle;
        }
    }
}
