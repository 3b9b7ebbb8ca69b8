/*
 * Serializable flags, all true by default, that choose whether a filler metal dialog uses
 * reference, name and number.
 */
namespace WPSMaker.Domain
{
    [System.Serializable]
    public class FillerMetalDialogSettings
    {
        public FillerMetalDialogSettings()
        {
            UseReference = true;
            UseName = true;
            UseNumber = true;
        }

        public bool UseName { get; set; }

        public bool UseNumber { get; set; }

        public bool UseReference { get; set; }
    }
}
