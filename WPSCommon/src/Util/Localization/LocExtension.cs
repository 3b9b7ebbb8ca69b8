/*
 * XAML markup extension that returns the localized text for its key, looked up through UILocalizer
 * with the UI prefix when XAML assigns the value.
 */
using System;
using System.Windows.Markup;

namespace WPSCommon.Util.Localization
{
    public class LocExtension : MarkupExtension
    {
        private string key;

        public LocExtension(string key)
        {
            this.key = key;
        }

        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            return UILocalizer.Instance.LocalizeWithUIPrefix(key);
        }
    }
}
