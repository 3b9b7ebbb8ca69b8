/*
 * Tests whether a double lies within an inclusive band of plus or minus epsilon around another
 * value.
 */
namespace WPSMaker.Util
{
    public static class DoubleExtensions
    {
        public const double DefaultEpsilon = 0.0001;
        public static bool EqualsEpsilon(this double d, double value, double epsilon = DefaultEpsilon)
        {
            return (d >= (value - epsilon)) && (d <= (value + epsilon));
        }
    }
}
