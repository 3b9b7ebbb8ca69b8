/*
 * Serializable flags, all five true by default, that decide whether a gas dialog uses
 * manufacturer, trade name, reference, symbol and designation.
 */
namespace WPSMaker.Domain
{
    [System.Serializable]
    public class GasDialogSettings
    {
        public GasDialogSettings()
        {
            UseManufacturer = true;
            UseTradename = true;
            UseReference = true;
            UseSymbol = true;
            UseDesignation = true;
        }
        public bool UseDesignation { get; set; }
        public bool UseManufacturer { get; set; }
        public bool UseReference { get; set; }
        public bool UseSymbol { get; set; }
        public bool UseTradename { get; set; }
    }
}
