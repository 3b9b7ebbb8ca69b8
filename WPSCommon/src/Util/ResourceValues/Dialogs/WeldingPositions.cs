/*
 * Gives the folder of welding-position bitmaps under the install directory, and their display
 * size.
 */
namespace WPSCommon.Util.ResourceValues.Dialogs
{
    public static class WeldingPositions
    {
        public static readonly string WELDING_POSITION_IMAGES_PATH = UserDataFolder.GetApplicationPath () + "Resources\\" + "Bitmaps\\WeldingPositions\\";
        /// <summary>
        /// Measured in WPF device-independent units.
        /// </summary>
        public const double IMAGE_SIZE = 100;
    }
}
