using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

namespace WPSCommon.Util.Localization
{
    /// <summary>
    /// Localize UIControls on WPS Maker with language of the system
    /// </summary>
    public class UILocalizer : LocalizerBase
    {
        #region Singleton

        private static UILocalizer _instance;

        /// <summary>
        /// Gets the single instance of the UILocalizer class.
        /// </summary>
        public static UILocalizer Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new UILocalizer();
                return _instance;
            }
        }

        #endregion

        /// <summary>
        /// Looks the key up with the "ui." prefix of the UI texts.
        /// </summary>
        public string LocalizeWithUIPrefix(string key)
        {
            return Localize("ui." + key);
        }

        /// <summary>
        /// Localize UIControls on WPS Maker
        /// </summary>
        /// <param name="obj">Object to localized</param> 
        public void LocalizeUI(object obj)
        {
            // this Order of localization is important
            this.DoLocalization(obj);

            DependencyObject dependencyObj = obj as DependencyObject;
            if (dependencyObj != null)
            {
                foreach (var child in LogicalTreeHelper.GetChildren(dependencyObj))
                {
                    this.LocalizeUI(child);
                }
            }

            FrameworkElement frameworkObj = obj as FrameworkElement;
            if (obj != null && frameworkObj != null && frameworkObj.ContextMenu != null)
            {
                this.LocalizeUI(frameworkObj.ContextMenu);
            }
        }

        /// <summary>
        /// Localize UIControls on WPS Maker
        /// </summary>
        /// <param name="obj">Object to Localized</param>  
        private void DoLocalization(object obj)
        {
            // We only translate items with an Uid
            string uid = GetUid(obj);
            if (string.IsNullOrEmpty(uid))
            {
                return;
            }

            // Translate Tooltip. This is universal for any translateable item so we do this first
            if (obj is FrameworkElement)
            {
                FrameworkElement itemAsControl = (FrameworkElement)obj;
                string uidWithTooltip = "ui.tooltip." + GetUid(obj);
                string translation = Localize(uidWithTooltip);

                // if the toolTip has been translated then set it
                if (uidWithTooltip != translation)
                    itemAsControl.ToolTip = translation;
            }

            // now set the regular items:
            if (obj is Button)
            {
                Button target = (Button)obj;
                if (target.Content == null || target.Content is string)
                    target.Content = Localize(uid);

                return;
            }

            if (obj is CheckBox)
            {
                CheckBox target = (CheckBox)obj;
                if (target.Content == null || target.Content is string)
                    target.Content = Localize(uid);

                return;
            }

            if (obj is GroupBox)
            {
                GroupBox target = (GroupBox)obj;
                target.Header = Localize(uid);

                return;
            }

            if (obj is Label)
            {
                Label target = (Label)obj;
                if (target.Content == null || target.Content is string)
                    target.Content = Localize(uid);

                return;
            }

            if (obj is MenuItem)
            {
                MenuItem target = (MenuItem)obj;
                target.Header = Localize(uid);

                return;
            }

            if (obj is TabItem)
            {
                TabItem target = (TabItem)obj;
                target.Header = Localize(uid);

                return;
            }

            if (obj is TextBlock)
            {
                TextBlock target = (TextBlock)obj;
                target.Text = Localize(uid);

                return;
            }

            if (obj is TextBox)
            {
                TextBox target = (TextBox)obj;
                target.Text = Localize(uid);
                return;
            }

            if (obj is Window)
            {
                Window target = (Window)obj;
                target.Title = Localize(uid);
                return;
            }

            if (obj is DataGrid)
            {
                DataGrid target = (DataGrid)obj;
                foreach (var column in target.Columns)
                {
                    column.Header = Localize(column.Header as string);
                }

                return;
            }
        }

        /// <summary>
        /// Gets Uid in a string
        /// </summary>
        /// <param name="obj">Object with Uid property</param> 
        private string GetUid(object obj)
        {
            PropertyInfo uidProperty = obj.GetType().GetProperty("Uid");
            if (uidProperty == null)
            {
                return null;
            }

            object uid = uidProperty.GetValue(obj, null);
            if (uid == null)
            {
                return null;
            }

            return uid as string;
        }
    }
}
