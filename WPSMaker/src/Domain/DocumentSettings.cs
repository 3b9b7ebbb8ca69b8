/*
 * Holds the six groups of per-document settings: page layout, styling, display, and the base
 * metal, filler metal and gas dialog settings. The class is marked serializable. Both construction
 * and CreateNew run the same Init, so a settings object never starts with a null group.
 */
using System;
using System.Xml.Serialization;
using WPSMaker.Model;

namespace WPSMaker.Domain
{
    [Serializable]
    public class DocumentSettings
    {
        public DocumentSettings()
        {
            Init();
        }

        public BaseMetalDialogSettings BaseMetalDialog { get; set; }
        public DisplaySettings Display { get; set; }
        public FillerMetalDialogSettings FillerMetalDialog { get; set; }
        public GasDialogSettings GasDialog { get; set; }
        public PageLayoutSettings PageLayout { get; set; }
        public StylingSettings Styling { get; set; }

        public void CreateNew()
        {
            Init();
        }

        /// <summary>
        /// Replaces every group with a new instance rather than resetting the existing ones, so
        /// CreateNew throws away all earlier settings.
        /// </summary>
        private void Init()
        {
            PageLayout = new PageLayoutSettings();
            Styling = new StylingSettings();
            Display = new DisplaySettings();
            BaseMetalDialog = new BaseMetalDialogSettings();
            FillerMetalDialog = new FillerMetalDialogSettings();
            GasDialog = new GasDialogSettings();
        }
    }
}
