#region References

using System.Collections.ObjectModel;
using WPSMaker.View;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;
using WPSCommon.Util.Localization;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Represents the View-Model for a parameter group.
    /// </summary>
    public class ParameterGroupVM : ViewModelBase<ParameterGroup>
    {
        #region Private Variables

        /// <summary>
        /// Kept for the metadata lookups below; the base class also receives it.
        /// </summary>
        private ParameterGroup parameterGroup;
        private IWpsDocumentActions wpsDocActions;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of ParameterGroupVM.
        /// </summary>
        /// <param name="parameterGroup">The ParameterGroup to present</param>
        public ParameterGroupVM(ParameterGroup parameterGroup, IWpsDocumentActions wpsDocActions = null)
            : base(parameterGroup)
        {
            // Passed on to every ParameterVM. When it is null, edits in this group do not mark the
            // document dirty.
            this.wpsDocActions = wpsDocActions;

            this.parameterGroup = parameterGroup;

            ParameterVMs = new ObservableCollection<ParameterVM>();

            // One ParameterVM per parameter, in the group's own order.
            parameterGroup.Parameters.ForEach(parameter =>
            {
                ParameterVMs.Add(new ParameterVM(parameter, wpsDocActions));
            });
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the ParameterGroup metadata DisplayName.
        /// </summary>
        public string DisplayName
        {
            get
            {
                // Localized for display; Name below returns the same metadata key unlocalized.
                return DocumentLocalizer.Instance.Localize(this.parameterGroup.Metadata.Name);
            }
        }

        /// <summary>
        /// Get the ParameterGroup metadata Multiplicity.
        /// </summary>
        public int Multiplicity
        {
            get
            {
                return this.parameterGroup.Metadata.Multiplicity;
            }
        }

        /// <summary>
        /// Gets the name of this ParameterGroup.
        /// </summary>
        public string Name
        {
            get
            {
                // Unlocalized metadata key, so it suits lookups that must not depend on the UI
                // language.
                return this.parameterGroup.Metadata.Name;
            }
        }

        /// <summary>
        /// Gets the list of ParameterVMs for this ParameterGroup.
        /// </summary>
        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }

        #endregion
    }
}
