namespace WPSMaker.Util
{
    using System;

    /// <summary>
    /// Provides all neccesary transformations and corrections for angles.
    /// </summary>
    public static class AngleOperations
    {
        #region Public methods

        /// <summary>
        /// c is ignored; for line a*x + b*y + c = 0 this gives the direction angle in radians, from
        /// -π to π.
        /// </summary>
        public static double CalculateAngleOfLine(double a, double b, double c)
        {
            return Math.Atan2(-a, b);
        }



        /// <summary>
        /// Degree to rad.
        /// </summary>
        /// <param name="degree">
        /// The angle.
        /// </param>
        /// <returns>
        /// The angle.
        /// </returns>
        public static double DegreeToRad(double degree)
        {
            return degree * Math.PI / 180.0;
        }



        public static double NormalizeAngleDegree(double angle)
        {
            // The % operator keeps the sign, so -90 becomes -90 and then 270 after the step below.
            angle %= 360.0;
            if (angle < 0.0)
            {
                angle += 360.0;
            }

            return angle;
        }



        public static double NormalizeAngleRad(double angle)
        {
            // Result lies in [0, 2π); for example -π/2 becomes 3π/2.
            angle %= 2 * Math.PI;
            if (angle < 0.0)
            {
                angle += 2 * Math.PI;
            }

            return angle;
        }



        /// <summary>
        /// Rad to degree.
        /// </summary>
        /// <param name="rad">
        /// The angle.
        /// </param>
        /// <returns>
        /// The angle in degree.
        /// </returns>
        public static double RadToDegree(double rad)
        {
            return rad * 180.0 / Math.PI;
        }
        #endregion
    }
}
