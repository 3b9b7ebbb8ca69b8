using System;

using System.Drawing;

using System.Linq;

using WW.Cad.Model;
using WW.Cad.Model.Entities;

using WW.Math;


using WPSMaker.Util;


namespace WPSMaker.Domain.JointDesign.Segment
{
    /// <summary>
    /// An arc, clockwise is false per default.
    /// </summary>
    internal class Arc : ISegment
    {
        // --------------------------------------------------------------------
        public Arc()
        {
            Clockwise = false;
        } // Arc()


        // --------------------------------------------------------------------
        public PointF Beginning
        { 
            get
            {
                return CalculatePoint(BeginningAngle);
            }
        } // Beginning


        public double BeginningAngle { get; set; }
        public PointF Center { get; set; }
        public bool Clockwise { get; set; }

        // --------------------------------------------------------------------
        public PointF End
        { 
            get
            {
                return CalculatePoint(EndAngle);
            }
        } // End

        public double EndAngle { get; set; }
        public double Radius { get; set; }


        // --------------------------------------------------------------------
        /// <summary>
        /// Calculates the corresponding angle to the constraint, that
        /// the arc's parameter y lies within this arc.
        /// <remarks>
        /// These calculations are only valid for the beginning and the
        /// end of the arc.
        /// </remarks>
        /// </summary>
        /// <param name="y"></param>
        /// <returns>the angle corresponding to the y-value</returns>
        public double CalculateAngleYConstraint(double y)
        {
              // Calculates the angle belonging to point y on the arc.
            double tmp = (y - Center.Y) / Radius;
            
            // normalize to [-1.0, 1.0]
            if (tmp < -1.0) 
            {
                tmp = -1.0;
            } // if
            else if (tmp > 1.0) 
            {
                tmp = 1.0;
            } // else if

            double angle = System.Math.Asin(tmp);

              // The value of asin lies always in [-PI/2, PI/2].
            if (System.Math.Sin(BeginningAngle) < 0.0 ) 
            {
                angle = System.Math.PI - angle;
            } // if
            else if (System.Math.Sin(BeginningAngle) > 0) 
            {
                angle = System.Math.PI - angle;
            } // else if

            return angle;
        } // CalculateAngleYConstraint()


        // --------------------------------------------------------------------
        public PointF CalculatePoint(double angle)
        {
            // Angles are taken in radians, counterclockwise from the +x axis; for example, center
            // (0,0), radius 2 and angle PI/2 give (0,2).
            return new PointF
                ((float)(Center.X + Radius * System.Math.Cos(angle)),
                (float)(Center.Y + Radius * System.Math.Sin(angle)));
        } // CalculatePoint


        // --------------------------------------------------------------------
        public DxfEntity ConvertToDxf(DxfModel model)
        {
            // Clockwise arcs are exported with the start and end angles swapped, so the exported
            // DxfArc always runs counterclockwise.
            if (Clockwise) 
            {
                return new DxfArc(new Point3D(Center.X, Center.Y, 0), 
                    Radius, EndAngle, BeginningAngle);
            }
            else
            {
                return new DxfArc(new Point3D(Center.X, Center.Y, 0),
                    Radius, BeginningAngle, EndAngle);
            }
        }

        // --------------------------------------------------------------------
        ISegment ISegment.Mirror(double a, double b, double c)
        {
            return Mirror(a, b, c);
        }


        // --------------------------------------------------------------------
        ISegment ISegment.Rotate(double angle)
        {
            return Rotate(angle);
        }

        // --------------------------------------------------------------------
        ISegment ISegment.Translate(PointF delta)
        {
            return Translate(delta);
        }

        // --------------------------------------------------------------------
        /// <summary>
        /// This function differs from ISegment.Mirror by the returning
        /// type.
        /// </summary>
        public Arc Mirror(double a, double b, double c)
        {
            // Reflecting about a line at angle t maps an angle x to 2t - x and reverses the
            // direction; for example, with t = 0 an arc from 0.5 to 1.0 becomes one from -0.5 to
            // -1.0, normalized, and Clockwise is flipped.
            return new Arc
            {
                BeginningAngle = AngleOperations
                    .NormalizeAngleRad(2 * AngleOperations.CalculateAngleOfLine(a, b, c)
                        - BeginningAngle),
                Center = Center.Mirror(a, b, c),
                Clockwise = !Clockwise,
                EndAngle = AngleOperations
                    .NormalizeAngleRad(2 * AngleOperations.CalculateAngleOfLine(a, b, c)
                        - EndAngle),
                Radius = Radius
            };

        }


        // --------------------------------------------------------------------
        // see interface method
        public Arc Rotate(double angle)
        {
            // Rotation is about the origin, so the center is rotated and both angles are shifted
            // by the same amount, in radians.
            return new Arc
            {
                BeginningAngle = this.BeginningAngle + angle,
                EndAngle = this.EndAngle + angle,
                Center = this.Center.Rotate(angle),
                Radius = this.Radius,
                Clockwise = this.Clockwise
            };
        }


        // --------------------------------------------------------------------
        public Arc Translate(PointF delta)
        {
            return new Arc
            {
                Center = this.Center.Translate(delta),
                Clockwise = this.Clockwise,
                Radius = this.Radius,
                BeginningAngle = BeginningAngle,
                EndAngle = EndAngle
            };
        }


        // --------------------------------------------------------------------
        public void UpdateBoundingBox(BoundingBox3 boundingBox3)
        {
            // Only the end points are added, so an arc that bulges past its end points can extend
            // beyond the box.
            boundingBox3.Update(this.Beginning);
            boundingBox3.Update(this.End);
        }
    } // public class Arc

    // ------------------------------------------------------------------------

    /// <summary>
    /// A line.
    /// </summary>
    internal class Line : ISegment
    {
        public Line()
        {

        }


        // --------------------------------------------------------------------
        /// <summary>
        /// Beginning and end
        /// </summary>
        public Line(PointF beginning, PointF end)
        {
            this.Beginning = beginning;
            this.End = end;
        }


        // --------------------------------------------------------------------
        public PointF Beginning { get; set; }
        public PointF End { get; set; }

        // --------------------------------------------------------------------
        /// <summary>
        /// Length of line.
        /// </summary>
        public double Length 
        {
            get
            {
                return PointExtensions.Distance(Beginning, End); 
            }
        } // Length


        // --------------------------------------------------------------------
        /// <summary>
        /// line from beginning to end in angle and length direction
        /// </summary>
        /// <param name="beginningPoint"></param>
        /// <param name="angle"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static Line CreateLineAngle(System.Drawing.PointF beginningPoint,
            double angle, double length)
        {
            Line tmp = new Line();
            tmp.Beginning = beginningPoint;
            tmp.End = new System.Drawing.PointF(
                (float)(length * System.Math.Cos(angle)) + beginningPoint.X,
                (float)(length * System.Math.Sin(angle)) + beginningPoint.Y);
            return tmp;
        } // CreateLineAngle


        // --------------------------------------------------------------------
        /// <summary>
        /// Line from beginning to end, with beginning and end laying in x,y plane
        /// Angle is the angle between the x-axis and the line.
        /// x is the value of the x-axis the line end should match.
        /// </summary>
        /// <param name="beginningPoint"></param>
        /// <param name="angle"></param>
        /// <param name="x"></param>
        /// <returns></returns>
        public static Line CreateLineXLimit(System.Drawing.PointF beginningPoint,
            double angle, double x)
        {
            Line tmp = new Line();
            tmp.Beginning = beginningPoint;
            tmp.End = new System.Drawing.PointF(
                (float)x,
                (float)((x - beginningPoint.X) * System.Math.Tan(angle)) + beginningPoint.Y);
            return tmp;
        } // CreateLineXLimit


        // --------------------------------------------------------------------
        /// <summary>
        /// Line from beginning to end, with beginning and end laying in x,y plane
        /// Angle is the angle between the x-axis and the line.
        /// y is the value of the y-axis the line end should match.
        /// </summary>
        /// <param name="beginningPoint"></param>
        /// <param name="angle"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public static Line CreateLineYLimit(PointF beginningPoint,
            double angle, double y)
        {
            Line tmp = new Line();
            tmp.Beginning = beginningPoint;
            tmp.End = new PointF(
                (float)((y - beginningPoint.Y) / System.Math.Tan(angle))
                    + beginningPoint.X,
                (float)y);
            return tmp;
        } // CreateLineYLimit


        // --------------------------------------------------------------------
        public DxfEntity ConvertToDxf(DxfModel model)
        {
            return new DxfLine(Beginning.ToDxfPoint(), 
                                this.End.ToDxfPoint());
        }


        // --------------------------------------------------------------------
        // see interface method
        ISegment ISegment.Mirror(double a, double b, double c)
        {
            return Mirror(a, b, c);
        }


        // --------------------------------------------------------------------
        ISegment ISegment.Rotate(double angle)
        {
            return Rotate(angle);
        }

        // --------------------------------------------------------------------
        ISegment ISegment.Translate(PointF delta)
        {
            return Translate(delta);
        }

        // --------------------------------------------------------------------
        /// <summary>
        /// This function differs from the ISegment.Mirror by the return
        /// type.
        /// </summary>
        public virtual Line Mirror(double a, double b, double c)
        {
            return new Line
            {
                Beginning = Beginning.Mirror(a, b, c),
                End = End.Mirror(a, b, c)
            };
        }

        
        // --------------------------------------------------------------------
        // see interface method
        public Line Rotate(double angle)
        {
            return new Line
            {
                Beginning = Beginning.Rotate(angle),
                End = End.Rotate(angle)
            };
        }


        // --------------------------------------------------------------------
        public Line Translate(System.Drawing.PointF delta)
        {
            return new Line
            {
                Beginning = Beginning.Translate(delta),
                End = End.Translate(delta)
            };
        }
        
        
        // --------------------------------------------------------------------
        public virtual void UpdateBoundingBox(BoundingBox3 boundingBox3)
        {
            boundingBox3.Update(Beginning);
            boundingBox3.Update(End);
        }
    } // public class Line
} // namespace
