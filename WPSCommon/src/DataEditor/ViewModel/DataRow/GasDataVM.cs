/*
 * Holds one editable row of the gas group table as ten string properties. Each setter goes through
 * ViewModelBase.SetProperty, which stores the value and raises PropertyChanged under the given
 * name only when the value actually differs. The properties follow the column order of the
 * "#Reference;Symbol;...;Prozesse" header that GasManager reads.
 */
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    /// <summary>
    /// One editable row of the gas group table. Fields start as empty strings, so a blank row saves as ten empty fields.
    /// </summary>
    public class GasDataVM : ViewModelBase
    {
        #region Fields
        private string reference = "";
        private string symbol = "";
        private string co2 = "";
        private string o2 = "";
        private string ar = "";
        private string he = "";
        private string h2 = "";
        private string n2 = "";
        private string no = "";
        private string prozesse = "";
        #endregion

        #region Public Properties
        /// <summary>
        /// Each setter passes its own property name as a literal, so renaming a property means
        /// changing that string too; otherwise bindings are told about a name they don't watch.
        /// </summary>
        public string Reference
        {
            get { return this.reference; }
            set { SetProperty(ref this.reference, value, "Reference"); }
        }

        public string Symbol
        {
            get { return this.symbol; }
            set { SetProperty(ref this.symbol, value, "Symbol"); }
        }

        public string CO2
        {
            get { return this.co2; }
            set { SetProperty(ref this.co2, value, "CO2"); }
        }

        public string O2
        {
            get { return this.o2; }
            set { SetProperty(ref this.o2, value, "O2"); }
        }

        public string Ar
        {
            get { return this.ar; }
            set { SetProperty(ref this.ar, value, "Ar"); }
        }

        public string He
        {
            get { return this.he; }
            set { SetProperty(ref this.he, value, "He"); }
        }

        public string H2
        {
            get { return this.h2; }
            set { SetProperty(ref this.h2, value, "H2"); }
        }

        public string N2
        {
            get { return this.n2; }
            set { SetProperty(ref this.n2, value, "N2"); }
        }

        public string NO
        {
            get { return this.no; }
            set { SetProperty(ref this.no, value, "NO"); }
        }

        /// <summary>
        /// In the group file that GasManager reads, the matching tenth column is split on spaces
        /// and commas into process numbers, "all" and "purging", so this text keeps that form.
        /// </summary>
        public string Prozesse
        {
            get { return this.prozesse; }
            set { SetProperty(ref this.prozesse, value, "Prozesse"); }
        }
        #endregion
    }
}
