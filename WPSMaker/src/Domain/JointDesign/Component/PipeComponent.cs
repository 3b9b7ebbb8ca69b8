/*
 * Serializable component whose constructor sets neither Name nor Type.
 */
using System;

namespace WPSMaker.Domain.JointDesign.Component
{
    [Serializable]
    public class PipeComponent:ComponentBase
    {
        public PipeComponent()
        {

        }
    }
}
