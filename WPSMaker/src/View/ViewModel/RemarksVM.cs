/*
 * Exposes a Remark's hidden flag, rich XAML text, text length and images for binding. The three
 * scalar properties write through to the remark only when the new value differs, then raise their
 * own change notification. None of them flags the document as changed.
 */
using System;
using WPSMaker.Domain;
using System.ComponentModel;
using WPSCommon.Util;
using System.Collections.ObjectModel;

namespace WPSMaker.View.ViewModel
{
    public class RemarksVM : PropertyChangedBase, INotifyPropertyChanged
    {        
        Remark remarks;

        WpsDocumentVM wpsDocumentVM;

        public RemarksVM(Remark remarks, WpsDocumentVM wpsDocumentVM)
        {
            this.remarks = remarks;
            this.wpsDocumentVM = wpsDocumentVM;
        }

        /// <summary>
        /// Unlike ParameterVM.Hidden, this setter is public and changes the flag directly.
        /// </summary>
        public Boolean Hidden
        {
            get
            {
                return remarks.Hidden;
            }
            set
            {
                if (remarks.Hidden != value)
                {
                    remarks.Hidden = value;
                    OnPropertyChanged("Hidden");
                }
            }
        }

        public Int64 RichTextLength
        {
            get
            {
                return remarks.RichTextLength;
            }
            set
            {
                if (remarks.RichTextLength != value)
                {
                    remarks.RichTextLength = value;
                    OnPropertyChanged("RichTextLength");
                }
            }
        }

        public string RichXAMLText
        {
            get
            {
                return remarks.RichXAMLText;
            }
            set
            {
                if (remarks.RichXAMLText != value)
                {
                    remarks.RichXAMLText = value;
                    OnPropertyChanged("RichXAMLText");
                }
            }
        }

        /// <summary>
        /// Returns and replaces the remark's own collection. Replacing it raises no notification,
        /// so bindings keep the old collection until they read the property again.
        /// </summary>
        public ObservableCollection<Picture> Images
        {
            get
            {
                return remarks.Images;
            }
            set
            {
                remarks.Images = value;
            }
        }
    }
}
