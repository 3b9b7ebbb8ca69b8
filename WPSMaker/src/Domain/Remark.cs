/*
 * Holds a remark as XAML rich text with attached pictures, a hidden flag and a stored text length.
 */
using System;

namespace WPSMaker.Domain
{
    [Serializable]
    public class Remark
    {

        /// <summary>
        /// (Re)initializes the content of this remark to the empty state
        /// </summary>
        public void Clear()
        {
            RichXAMLText = "";
            // Empties the existing collection instead of assigning a new one, so anything bound to
            // Images keeps the same instance; Hidden and RichTextLength are left as they are.
            Images.Clear();
        }




        [System.Xml.Serialization.XmlAttribute]
        [System.ComponentModel.DefaultValue(false)]
        public bool Hidden
        {
            get;
            set;
        }
        public System.Collections.ObjectModel.ObservableCollection<Picture> Images { get; set; }
        [System.Xml.Serialization.XmlAttribute]
        public long RichTextLength { get; set; }

        public string RichXAMLText { get; set; }



        public Remark()
        {
            RichXAMLText = "";
            Images = new System.Collections.ObjectModel.ObservableCollection<Picture>();
        }

    }
}
