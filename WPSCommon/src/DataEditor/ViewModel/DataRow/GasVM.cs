/*
 * Holds one editable gas entry as twelve string properties, each over a field that starts empty.
 * Setters route through ViewModelBase.SetProperty, which raises PropertyChanged under the given
 * name only when the value actually changes. GasListVM fills the properties from row positions 0
 * to 11 and reads them back in that same order.
 */
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    /// <summary>
    /// One editable gas row. Fields start as empty strings, so a blank row saves as twelve empty fields.
    /// </summary>
    public class GasVM : ViewModelBase
    {
        #region Fields
        private string tradeName = "";
        private string manufacturer = "";
        private string symbol = "";
        private string reference = "";
        private string designation = "";
        private string co2 = "";
        private string o2 = "";
        private string ar = "";
        private string he = "";
        private string h2 = "";
        private string n2 = "";
        private string no = "";
        #endregion

        #region Public Properties
        /// <summary>
        /// GasListVM uses these Header-suffixed names. The name string in each setter must equal
        /// the property name, or PropertyChanged reports a name that bindings don't watch.
        /// </summary>
        public string GasTradeNameHeader
        {
            get { return this.tradeName; }
            set { SetProperty(ref this.tradeName, value, "GasTradeNameHeader"); }
        }

        public string GasManufacturerHeader
        {
            get { return this.manufacturer; }
            set { SetProperty(ref this.manufacturer, value, "GasManufacturerHeader"); }
        }

        public string GasSymbolHeader
        {
            get { return this.symbol; }
            set { SetProperty(ref this.symbol, value, "GasSymbolHeader"); }
        }

        public string GasReferenceHeader
        {
            get { return this.reference; }
            set { SetProperty(ref this.reference, value, "GasReferenceHeader"); }
        }

        public string GasDesignationHeader
        {
            get { return this.designation; }
            set { SetProperty(ref this.designation, value, "GasDesignationHeader"); }
        }

        /// <summary>
        /// The seven rate properties hold the text of the CO2 to NO columns exactly as read, with
        /// no numeric check, so any string, including an empty one, is stored and saved back.
        /// </summary>
        public string GasCO2Header
        {
            get { return this.co2; }
            set { SetProperty(ref this.co2, value, "GasCO2Header"); }
        }

        public string GasO2Header
        {
            get { return this.o2; }
            set { SetProperty(ref this.o2, value, "GasO2Header"); }
        }

        public string GasArHeader
        {
            get { return this.ar; }
            set { SetProperty(ref this.ar, value, "GasArHeader"); }
        }

        public string GasHeHeader
        {
            get { return this.he; }
            set { SetProperty(ref this.he, value, "GasHeHeader"); }
        }

        public string GasH2Header
        {
            get { return this.h2; }
            set { SetProperty(ref this.h2, value, "GasH2Header"); }
        }

        public string GasN2Header
        {
            get { return this.n2; }
            set { SetProperty(ref this.n2, value, "GasN2Header"); }
        }

        public string GasNOHeader
        {
            get { return this.no; }
            set { SetProperty(ref this.no, value, "GasNOHeader"); }
        }
        #endregion
    }
}
