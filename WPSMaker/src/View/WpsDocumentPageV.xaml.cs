using System.Windows;
using System.Windows.Controls;
using WPSMaker.Domain;

namespace WPSMaker.View
{
    /// <summary>
    /// One sheet of the document on screen. PageContent is the paper, GridContentArea the part of
    /// it inside the margins that the tables fill; printing moves PageContent out of Root onto a
    /// fixed page.
    /// </summary>
    public partial class WpsDocumentPageV : UserControl
    {
        /// <summary>
        /// The layout settings are in hundredths of an inch, WPF units are 1/96 inch, hence the
        /// factor 0.96 (the same as the printed page size).
        /// </summary>
        public WpsDocumentPageV(PageLayoutSettings pageLayoutSettings)
        {
            InitializeComponent();

            PageContent.Width = pageLayoutSettings.BoundsWidth * 0.96;
            PageContent.Height = pageLayoutSettings.BoundsHeight * 0.96;
            GridContentArea.Margin = new Thickness(
                pageLayoutSettings.MarginLeft * 0.96,
                pageLayoutSettings.MarginTop * 0.96,
                pageLayoutSettings.MarginRight * 0.96,
                pageLayoutSettings.MarginBottom * 0.96);
        }
    }
}
