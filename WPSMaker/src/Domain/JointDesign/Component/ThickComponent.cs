/*
 * Abstract base that adds a Thickness property to components; derived shapes read it when they
 * build their geometry.
 */
using System;
using WPSMaker.Domain.JointDesign.Segment;
using WPSMaker.Domain.JointDesign.Dimension;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public abstract class ThickComponent : ComponentBase
    {
        private float thickness;

        public ThickComponent()
        {
        }
        public float Thickness
        {
            get
            {
                return this.thickness;
            }
            set
            {
                // The comparison leaves Dirty untouched when the same thickness is assigned again.
                if (this.thickness != value)
                {
                    this.thickness = value;
                    this.Dirty = true;
                }
            }
        }
    }
}
