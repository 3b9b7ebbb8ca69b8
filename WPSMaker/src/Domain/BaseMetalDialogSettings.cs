/*
 * Serializable set of four flags, all on by default, that choose which base metal fields a dialog
 * uses.
 */
namespace WPSMaker.Domain
{
    [System.Serializable]
    public class BaseMetalDialogSettings
    {
        public BaseMetalDialogSettings()
        {
            UseGroup = true;
            UseReference = true;
            UseName = true;
            UseNumber = true;
        }
        public bool UseGroup { get; set; }
        public bool UseName { get; set; }
        public bool UseNumber { get; set; }
        public bool UseReference { get; set; }
    }
}
