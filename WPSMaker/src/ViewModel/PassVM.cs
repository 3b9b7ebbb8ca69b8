#region References

using System.Collections.ObjectModel;
using WPSMaker.View;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Represents the View Model for a Pass.
    /// </summary>
    public class PassVM : ViewModelBase<Pass>
    {
        #region Private Variables

        private Pass pass;
        private IWpsDocumentActions wpsDocActions;

        #endregion

        #region constructor

        /// <summary>
        /// Creates a new instance of PassVM.
        /// </summary>
        public PassVM(Pass pass, IWpsDocumentActions wpsDocActions)
            : base(pass)
        {
            // Passed on to each ParameterVM so parameter edits mark the document dirty.
            this.wpsDocActions = wpsDocActions;
            this.pass = pass;

            ParameterVMs = new ObservableCollection<ParameterVM>();

            // One ParameterVM per parameter, in the pass's own order; the collection is not
            // refilled later.
            pass.Parameters.ForEach(e =>
            {
                this.ParameterVMs.Add(new ParameterVM(e, wpsDocActions));
            });
        }

        #endregion constructor

        #region Public members

        /// <summary>
        /// Gets the list of ParameterVMs for this Pass.
        /// </summary>
        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }
        #endregion Public members
    }
}
