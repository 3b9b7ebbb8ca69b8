/*
 * Holds one base-metal row as five string cells, each backed by a field that starts as an empty
 * string rather than null. Every setter stores through SetProperty and hands over the property's
 * own name as text, so that text must change along with any rename of a property.
 */
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class BaseMetalVM : ViewModelBase
    {
        #region Fields
		/// <summary>
		/// The @ prefix only escapes the identifier; the field is simply named group.
		/// </summary>
		private string @group = "";
		private string @material = "";
		private string name = "";
		private string number = "";
		private string reference = "";
        #endregion

        #region Public Properties
		public string BaseMetalGroupHeader
        {
            get
            {
                return this.@group;
            }
            set
            {
				SetProperty(ref this.@group, value, "BaseMetalGroupHeader");
            }
        }

		public string BaseMetalMaterialHeader
        {
            get
            {
                return this.@material;
            }
            set
            {
                SetProperty(ref this.@material, value, "BaseMetalMaterialHeader");
            }
        }

		public string BaseMetalNameHeader
        {
            get
            {
                return this.name;
            }
            set
            {
                SetProperty(ref this.name, value, "BaseMetalNameHeader");
            }
        }

		public string BaseMetalNumberHeader
        {
            get
            {
                return this.number;
            }
            set
            {
                SetProperty(ref this.number, value, "BaseMetalNumberHeader");
            }
        }
        #endregion

		/// <summary>
		/// In the saved row this value sits in position two, between group and name, even though it
		/// is declared last here.
		/// </summary>
		public string BaseMetalReferenceHeader
        {
            get
            {
				return this.reference;
            }
            set
            {
				SetProperty(ref this.reference, value, "BaseMetalReferenceHeader");
            }
        }
    }
}
