/*
 * Holds the view models for the default settings dialog, all created once in the constructor. The
 * class does not derive from ViewModelBase, and its private setters never raise change
 * notifications. Besides the document defaults and the passed-in settings view model, it builds
 * one fresh parameter for each metadata entry in the "MSGPulseParameters" group.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WPSMaker.Util;
using WPSMaker.Logic;
using WPSMaker.Model;
using System.Windows;
using WPSMaker.Domain;

namespace WPSMaker.ViewModel
{
    public class DefaultSettingsDialogVM
    {
        #region Constructor

        public DefaultSettingsDialogVM(WpsMakerSettingsVM wpsMakerSettingsVM)
        {
            // The settings view model is stored before InitComponents runs.
            this.WpsMakerSettingsVM = wpsMakerSettingsVM;
            InitComponents();
        }

        #endregion Constructor

        #region Properties

        /// <summary>
        /// Default document settings
        /// </summary>
        public DefaultDocumentSettingsVM DefaultDocumentSettingsVM { get; private set; }

        /// <summary>
        /// List of all MSG Pulse Parameter
        /// </summary>
        public ObservableCollection<ParameterVM> MSGPulseParameters { get; private set; }



        public WpsMakerSettingsVM WpsMakerSettingsVM { get; private set; }
        #endregion Properties

        #region Methods

        /// <summary>
        /// Initialize all project specific components
        /// </summary>
        private void InitComponents()
        {
            DefaultDocumentSettingsVM = new DefaultDocumentSettingsVM();

            MSGPulseParameters = new ObservableCollection<ParameterVM>();
            // Each metadata entry of the group becomes a newly created parameter wrapped in a
            // ParameterVM with a null second argument. The collection keeps the order of the
            // metadata list.
            ModelTreeHelper.GetParameterGroupMetadataForName("MSGPulseParameters", MetadataManager.Instance.Data.ParameterGroupMetadatas).ParameterMetadatas.ForEach(e => 
            {
                MSGPulseParameters.Add(new ParameterVM(ParameterGeneratorHelper.CreateNewParameterFromMetadata(e), null)); 
            });


        }
        #endregion
    }
}
