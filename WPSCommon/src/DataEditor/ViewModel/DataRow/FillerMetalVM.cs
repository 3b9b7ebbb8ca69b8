/*
 * Holds one filler-metal row as six string cells for editing, each starting as an empty string so
 * a newly created row saves without nulls. Each setter goes through SetProperty with the
 * property's own name as text, which has to be updated by hand if a property is renamed.
 */
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class FillerMetalVM : ViewModelBase
    {
        #region Fields
		/// <summary>
		/// Fields are listed alphabetically; the saved column order comes from FillerMetalListVM,
		/// not from this declaration order.
		/// </summary>
		private string manufacturer = "";
		private string material = "";
		private string name = "";
		private string number = "";
		private string reference = "";
		private string tradename = "";
        #endregion

		#region Public Properties
		public string FillerMetalManufacturerHeader
		{
			get
			{
				return this.manufacturer;
			}
			set
			{
				SetProperty(ref this.manufacturer, value, "FillerMetalManufacturerHeader");
			}
		}

		public string FillerMetalMaterialHeader
		{
			get
			{
				return this.material;
			}
			set
			{
				SetProperty(ref this.material, value, "FillerMetalMaterialHeader");
			}
		}

		public string FillerMetalNameHeader
		{
			get
			{
				return this.name;
			}
			set
			{
				SetProperty(ref this.name, value, "FillerMetalNameHeader");
			}
		}

		public string FillerMetalNumberHeader
		{
			get
			{
				return this.number;
			}
			set
			{
				SetProperty(ref this.number, value, "FillerMetalNumberHeader");
			}
		}

		public string FillerMetalReferenceHeader
		{
			get
			{
				return this.reference;
			}
			set
			{
				SetProperty(ref this.reference, value, "FillerMetalReferenceHeader");
			}
		}

		public string FillerMetalTradeNameHeader
		{
			get
			{
				return this.tradename;
			}
			set
			{
				SetProperty(ref this.tradename, value, "FillerMetalTradeNameHeader");
			}
		}
		#endregion
    }
}
