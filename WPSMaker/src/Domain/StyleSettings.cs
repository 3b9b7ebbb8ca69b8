/*
 * Holds document styles as parameter groups built from the style metadata in MetadataManager.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Util;
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class StyleSettings
    {
        private List<ParameterGroup> _styles;
        public StyleSettings()
        {
            Styles = new List<ParameterGroup>();
        }
        public List<ParameterGroup> Styles
        {
            get
            {
                return _styles;
            }
            set
            {
                if (_styles != value)
                {
                    _styles = value;
                }
            }
        }
        public void CreateNew()
        {
            var metadata = MetadataManager.Instance.Data.StyleDataMetadata;
            // Clears the list in place, so existing references to Styles stay valid. It then adds
            // one new group per metadata group, in order, and needs the metadata to be loaded
            // first.
            Styles.Clear();
            metadata.ParameterGroupMetadatas.ForEach(e => Styles.Add(ParameterGeneratorHelper.CreateNewParameterGroupFromMetadata(e)));
        }
    }
}
