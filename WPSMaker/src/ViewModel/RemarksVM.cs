#region References

using System.Collections.ObjectModel;
using System.Linq;
using WPSMaker.Domain;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Represents the ViewModel for the notation of the WPS.
    /// </summary>
    public class RemarksVM : ViewModelBase
    {
        #region Private Variables

        private Remark remarks;
        private IWpsDocumentActions wpsDocActions;

        #endregion

        #region constructor

        /// <summary>
        /// Creates a new instance of <code>RemarksVM</code>.
        /// </summary>
        public RemarksVM(Remark remarks, IWpsDocumentActions wpsDocActions)
        {
            this.remarks = remarks;
            this.wpsDocActions = wpsDocActions;

            RegisterEventHandlers();
        }

        #endregion constructor

        #region Public members

        /// <summary>
        /// Gets and sets if this notaion should be hidden from the RemarksEditorUC.
        /// </summary>
        public bool Hidden
        {
            get
            {
                return remarks.Hidden;
            }
            set
            {
                // Equal values return early. A Hidden change alone does not mark the document
                // dirty, because the handler below reacts only to RichXAMLText.
                if (remarks.Hidden != value)
                {
                    remarks.Hidden = value;
                    this.RaisePropertyChanged("Hidden");
                }
            }
        }

        /// <summary>
        /// Gets and sets the images that will be shown when this notation is presented to
        /// the user.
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

        /// <summary>
        /// Gets and sets the length of the RichXAMLText. This property is used to conserve selections.
        /// </summary>
        public long RichTextLength
        {
            get
            {
                return remarks.RichTextLength;
            }
            set
            {
                // Kept only to restore selections; a change here does not mark the document dirty.
                if (remarks.RichTextLength != value)
                {
                    remarks.RichTextLength = value;
                    this.RaisePropertyChanged("RichTextLength");
                }
            }
        }

        /// <summary>
        /// Gets and sets the rich text entered by user in Xaml format.
        /// </summary>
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
                    this.RaisePropertyChanged("RichXAMLText");
                }
            }
        }

        #endregion Public members

        #region Private methods
        private void RegisterEventHandlers()
        {
            // Only RichXAMLText edits mark the document dirty among this view model's own property
            // changes.
            this.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "RichXAMLText")
                {
                    // wpsDocActions is dereferenced without a null check here, so a RemarksVM
                    // requires a non-null instance.
                    this.wpsDocActions.MakeDirty();
                }
            };

            // Subscribes to the collection present at construction, so image additions and
            // removals in it mark the document dirty.
            this.Images.CollectionChanged += (s, e) =>
            {
                this.wpsDocActions.MakeDirty();
            };
        }

        #endregion Private methods
    }
}
