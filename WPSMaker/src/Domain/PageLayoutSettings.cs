/*
 * Serializable page layout: paper name, orientation, integer margins and printable bounds. The
 * empty constructor leaves every number 0, Landscape false and PaperName null.
 */
namespace WPSMaker.Domain
{
    [System.Serializable]
    public class PageLayoutSettings
    {
        public PageLayoutSettings()
        {
        }
        public int BoundsHeight { get; set; }
        public int BoundsWidth { get; set; }
        public int BoundsX { get; set; }
        public int BoundsY { get; set; }
        public bool Landscape { get; set; }
        public int MarginBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int MarginTop { get; set; }
        public string PaperName { get; set; }
    }
}
