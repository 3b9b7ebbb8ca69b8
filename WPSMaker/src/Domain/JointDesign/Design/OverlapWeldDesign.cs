/*
 * Models an overlap weld of two identical plates: part 2 is turned by pi and the pair is separated
 * vertically by Gap, split evenly above and below the origin. AddAdditionalDimensions draws that
 * gap only when it is non-zero.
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
    public class OverlapWeldDesign : DesignBase
    {
        readonly List<Tuple<ComponentType, ComponentType>> possibleCombinations = new List<Tuple<ComponentType, ComponentType>>
                                                                                  {
                                                                                      new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.Plate),
                                                                                  };

        public OverlapWeldDesign() : base(DesignType.OverlapWeld)
        {
            // Both parts get the same default plate.
            SetDefaultComponent(ComponentType.Plate, 1);
            SetDefaultComponent(ComponentType.Plate, 2);
            Gap = 0;
        }

        [XmlIgnore]
        public override List<Tuple<ComponentType, ComponentType>> PossibleCombinations
        {
            get { return possibleCombinations; }
        }

        public double Gap { get; set; }

        public override void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            // The type is ignored; every part is a 2 x 30 plate with alignment 0.8.
            PlateComponent component = new PlateComponent();
            component.Thickness = 2;
            component.Length = 30;
            component.Alignment = 0.8f;
            SetComponent(component, componentNumber);
        }

        protected override void AddAdditionalDimensions()
        {
            Dimensions.Clear();
            // Vertical dimension centred on the origin, e.g. Gap 2 spans -1 to 1, placed on the
            // non-Above side.
            if (!Gap.EqualsEpsilon(0, DoubleExtensions.DefaultEpsilon))
            {
                var gapDimension = new AlignedDimension
                {
                    Point1 = new PointF(0, -0.5f*(float) Gap),
                    Point2 = new PointF(0, 0.5f*(float) Gap),
                    Above = false
                };
                Dimensions.Add(gapDimension);
            }
        }
        protected override void SetComponentTransformations()
        {
            base.SetComponentTransformations();
            // Part 2 is turned half a turn to mirror part 1. Part 1 then moves down and part 2
            // moves up by half the gap each.
            Angle2 = Math.PI;
            Translation1 = new PointF(0, -0.5f * (float)Gap);
            Translation2 = new PointF(0, 0.5f * (float)Gap);
        }
    }
}
