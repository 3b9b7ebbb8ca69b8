/*
 * Holds one font size choice for the settings dialog: a localized label, the selected size, which
 * raises a change notification through the base class, and the fixed list of sizes offered.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util;
using WPSCommon.Util.Localization;

namespace WPSMaker.ViewModel
{
    public class FontSizeVM : WPSCommon.Util.ViewModelBase
    {
        private double _fontSize;
        private string _label;

		public FontSizeVM(string label, double fontSize)
		{
            _label = label;
            _fontSize = fontSize;
            InitComponents();
		}

        public List<double> AvailibleFontSizes { get; private set; }
        public double FontSize
        {
            get { return _fontSize; }
            set { SetProperty(ref _fontSize, value, "FontSize"); }
        }

        public string LocalizedLabel
        {
            // The label is localized on each read.
            get { return UILocalizer.Instance.LocalizeWithUIPrefix(_label); }
        }

        private void InitComponents()
        {
            // Range(4, 17) yields 17 whole numbers starting at 4, so the choices run from 4 to 20.
            AvailibleFontSizes = new List<double>(Enumerable.Range(4, 17).Select(i => (double)i));
        }
    }
}
