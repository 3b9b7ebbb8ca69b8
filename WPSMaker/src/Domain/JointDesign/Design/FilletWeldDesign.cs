/*
 * Models a fillet weld in which part 1 is always a plate and part 2 is an I, Y, X, U or DU profile
 * standing on it at an adjustable Angle, lifted by Gap. SetComponentTransformations turns part 2
 * by Angle minus pi, then shifts it so its lowest point sits at height Gap and slides it sideways
 * along the angled line. AddAdditionalDimensions rebuilds the gap and angle dimensions from the
 * same Gap and Angle values. AddAdditionalDxfEntities places optional "a"-prefixed left and right
 * labels with leaders just outside part 2. Both sine-based calculations use a floor of 0.3 on the
 * divisor, so near-horizontal angles still give finite offsets.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms.VisualStyles;
using System.Xml.Serialization;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Math;

namespace WPSMaker.Domain.JointDesign.Design
{
    [Serializable]
    public class FilletWeldDesign : DesignBase
    {
        /// <summary>
        /// Allowed (part 1, part 2) type pairs. PossibleCombinations hands out this same list
        /// instance, so a caller that edits it changes this design's list.
        /// </summary>
        readonly List<Tuple<ComponentType, ComponentType>> possibleCombinations = new List<Tuple<ComponentType, ComponentType>>{
            new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.I),
            new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.Y),
            new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.X),
            new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.U),
            new Tuple<ComponentType, ComponentType>(ComponentType.Plate, ComponentType.DU),
        };
        /// <summary>
        /// Centered maps to a plate Alignment of 0.5 in SetComponentTransformations.
        /// </summary>
        private FilletWeldPlateOrientation plateOrientation = FilletWeldPlateOrientation.Centered;

        public FilletWeldDesign()
            : base(DesignType.FilletWeld)
        {
            // Only part 1 gets a default here; this constructor does not set part 2.
            SetDefaultComponent(ComponentType.Plate, 1);
            Gap = 0;
            // Angle is in radians; pi/2 stands part 2 upright on the plate.
            Angle = Math.PI/2;
        }

        /// <summary>
        /// The pairs are fixed per class, so they are kept out of XML serialization.
        /// </summary>
        [XmlIgnore]
        public override List<Tuple<ComponentType, ComponentType>> PossibleCombinations
        {
            get { return possibleCombinations; }
        }

        /// <summary>
        /// Radians, measured from the positive x axis; it drives the rotation and horizontal shift
        /// of part 2, the angle dimension and the label offset.
        /// </summary>
        public double Angle { get; set; }
        /// <summary>
        /// Left label text, drawn as "a" followed by this value; null or empty draws no label.
        /// </summary>
        public string ASizeL { get; set; }
        public string ASizeR { get; set; }
        /// <summary>
        /// Height above y = 0 at which part 2's lowest point is placed; zero within epsilon also
        /// suppresses the gap dimension.
        /// </summary>
        public double Gap { get; set; }

        public FilletWeldPlateOrientation PlateOrientation
        {
            get { return plateOrientation; }
            set { plateOrientation = value; }
        }
        public override void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            ComponentBase component = null;
            // Number 1 is a 10 x 50 centred plate whatever type is passed.
            if (componentNumber == 1)
            {
                component = new PlateComponent
                {
                    Thickness = 10,
                    Length = 50,
                    Alignment = 0.5f
                };
            }
            else
            {
                switch (type)
                {
                    // A plate as part 2 leaves component null, so SetComponent receives null.
                    case ComponentType.Plate:
                        break;
                    case ComponentType.DU:
                        // Profile angles are given in degrees and stored in radians.
                        component = new DUComponent()
                        {
                            Thickness = 40.0f,
                            Center = 20.0f,
                            BottomAngle = AngleOperations.DegreeToRad(25),
                            TopAngle = AngleOperations.DegreeToRad(30),
                            BottomRadius = 5.0f,
                            TopRadius = 5.0f,
                            Face = 2.0f,
                        };
                        break;
                    case ComponentType.U:
                        component = new UComponent
                        {
                            Thickness = 40.0f,
                            TopAngle = AngleOperations.DegreeToRad(25),
                            TopRadius = 5.0f,
                            Face = 2.0f
                        };
                        break;
                    case ComponentType.X:
                        component = new XComponent
                        {
                            Thickness = 40.0f,
                            BottomAngle = AngleOperations.DegreeToRad(25),
                            TopAngle = AngleOperations.DegreeToRad(30),
                            Face = 2.0f,
                            Center = 20.0f
                        };
                        break;

                    case ComponentType.Y:
                        component = new YComponent
                        {
                            Thickness = 40.0f,
                            TopAngle = AngleOperations.DegreeToRad(25),
                            Face = 2.0f
                        };
                        break;
                    case ComponentType.I:
                        component = new IComponent
                        {
                            Width = 30.0f,
                            Thickness = 40.0f,
                            BevelAngle = 0
                        };
                        break;
                    // Any type without a case also passes null to SetComponent.
                    default:
                        component = null;
                        break;
                }
            }

            SetComponent(component, componentNumber);
        }

        protected override void AddAdditionalDimensions()
        {
            // Cleared first so repeated calls rebuild the list instead of adding duplicates.
            Dimensions.Clear();
            // Vertical dimension from the origin up to (0, Gap).
            if (!Gap.EqualsEpsilon(0, DoubleExtensions.DefaultEpsilon))
            {
                var gapDimension = new AlignedDimension
                {
                    Point1 = new PointF(0, 0),
                    Point2 = new PointF(0, (float)Gap),
                    Above = true,
                    Distance = DimensionFormat.alignedDimensionDistance
                };
                Dimensions.Add(gapDimension);
            }
            if (!Angle.EqualsEpsilon(0, DoubleExtensions.DefaultEpsilon))
            {
                // Fallback arc radius when there is no part 1; otherwise it is 40% of the plate
                // length, e.g. 0.4 * 50 = 20.
                var radius = 15.0;
                if (Component1 != null)
                {
                    // Assumes part 1 is a PlateComponent, which SetDefaultComponent guarantees for
                    // number 1.
                    radius = 0.4*((PlateComponent) Component1).Length;
                }
                // The arc runs from the x axis to the unit vector at Angle; for pi/2 that is (1,0)
                // to (0,1).
                var angularDimension = new AngularDimension
                    (new PointF(0, 0), new PointF(1, 0), new PointF((float) Math.Cos(Angle), (float) Math.Sin(Angle)))
                {
                    Radius = radius,
                    ExtensionLineGap = DimensionFormat.angularDimensionExtensionLineGap
                };
                Dimensions.Add(angularDimension);
            }
        }

        protected override void AddAdditionalDxfEntities(DxfModel model, double fontScaleFactor)
        {
            // Horizontal distance from the origin to part 2's side, where the labels start; it
            // stays 0 without part 2.
            var ypos = 0.0;
            if (Component2 != null)
            {
                var bb = Component2.ComputeBoundingBox();
                // Half of part 2's bounding-box height, e.g. 40 thick gives 20.
                var componentHeight = 0.5 * (bb.Corner2.Y - bb.Corner1.Y);
                // Dividing by |sin Angle| with a floor of 0.3: at 90 degrees, 20 / 1 = 20; at 10
                // degrees, sin is about 0.17, so 20 / 0.3 is about 66.7.
                if (Math.Abs(Math.Sin(Angle)) > 0.3)
                {
                    ypos = componentHeight/Math.Abs(Math.Sin(Angle));
                }
                else
                {
                    ypos = componentHeight/0.3;
                }
                
            }
            
            // All offsets scale with fontScaleFactor; at 1 the step and margin are 2 and the
            // leader run is 4.
            var ystep = 2.0*fontScaleFactor;
            var x = ypos + ystep;
            var y = 0.0 + ystep;
            var margin = 2.0*fontScaleFactor;
            var leaderlength = 4.0*fontScaleFactor;
            if (!String.IsNullOrEmpty(ASizeL))
            {
                // The text's bottom-right corner sits at the leader's outer end, so the text
                // extends away from the joint; the right label mirrors this with BottomLeft.
                var p = new Point3D(-x - margin - leaderlength, y + margin, 0);
                var text = new DxfMText(String.Format("a{0}", ASizeL), p, 1.5 * fontScaleFactor);
                text.AttachmentPoint = AttachmentPoint.BottomRight;
                model.Entities.Add(text);

                // The leader starts at (-x, y), goes diagonally up-left by margin, then runs
                // horizontally for leaderlength to the text.
                var leader = new DxfLeader(model);
                leader.Vertices.AddRange(new[]
                {
                    new Point3D(-x, y, 0),
                    new Point3D(-x - margin, y + margin, 0),
                    new Point3D(-x - margin - leaderlength, y + margin, 0)
                });
                leader.AssociatedAnnotation = text;
                model.Entities.Add(leader);
            }
            if (!String.IsNullOrEmpty(ASizeR))
            {
                var p = new Point3D(x + margin + leaderlength, y + margin, 0);
                var text = new DxfMText(String.Format("a{0}", ASizeR), p, 1.5 * fontScaleFactor);
                text.AttachmentPoint = AttachmentPoint.BottomLeft;
                model.Entities.Add(text);

                var leader = new DxfLeader(model);
                leader.Vertices.AddRange(new[]
                {
                    new Point3D(x, y, 0),
                    new Point3D(x + margin, y + margin, 0),
                    new Point3D(x + margin + leaderlength, y + margin, 0)
                });
                leader.AssociatedAnnotation = text;
                model.Entities.Add(leader);
            }

        }

        protected override void SetComponentTransformations()
        {
            // The base transformations run first; this method then overrides the plate alignment
            // and part 2's angle and translation.
            base.SetComponentTransformations();
            // The plate reaches out to the left of part 2 (all of its length left of the origin),
            // to the right, or centred on it.
            if (Component1 != null)
            {
                ((PlateComponent)Component1).Alignment = PlateOrientation == FilletWeldPlateOrientation.Left ? 1
                    : PlateOrientation == FilletWeldPlateOrientation.Right ? 0 : 0.5f;
            }
            var dx = 0.0;
            var dy = 0.0;
            // For the default pi/2 this gives -pi/2.
            Angle2 = Angle - Math.PI;
            if (Component2 != null)
            {
                // dy raises part 2's lowest point to Gap, e.g. Corner1.Y = -40 with Gap 0 gives dy
                // = 40.
                var bb = ResultComponent2.ComputeBoundingBox();
                dy = Gap - bb.Corner1.Y;
                // dx = dy * cot(Angle) keeps part 2 on the angled line: 0 at 90 degrees, and equal
                // to dy at 45 degrees. Below |sin| = 0.3, the divisor is fixed at 0.3 and the sign
                // of the sine is lost.
                if (Math.Abs(Math.Sin(Angle)) > 0.3)
                {
                    dx = dy*Math.Cos(Angle)/Math.Sin(Angle);
                }
                else
                {
                    dx = dy*Math.Cos(Angle)/0.3;
                }
            }
            
            // Without part 2 the translation is (0, 0).
            Translation2 = new PointF((float)dx, (float)(dy));
        }
    }
}
