/*
 * Exposes a HeadData model to the view. Its parameters become ParameterVMs built once at
 * construction, and the logo bitmap is written straight through to the model, marking the document
 * dirty whenever it changes.
 */
using System.Drawing;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain;
using System.Collections.ObjectModel;
using WPSMaker.Domain.Interface;

namespace WPSMaker.ViewModel
{
    public class HeadDataVM : ViewModelBase
    {
        #region Commands

        private RelayCommand<LayerVM>  _removeLogoCmd = null;

        #endregion


        private readonly HeadData headData;
        private readonly IWpsDocumentActions wpsDocActions;

        public HeadDataVM(HeadData headData, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            this.headData = headData;
            InitComponents();
        }

        public Bitmap LogoBitmap
        {
            get { return headData.LogoBitmap; }
            set
            {
                // Bitmap has no equality operator of its own, so this compares references and any
                // different Bitmap object counts as a change.
                if (headData.LogoBitmap != value)
                {
                    headData.LogoBitmap = value;
                    wpsDocActions.MakeDirty();
                    RaisePropertyChanged("LogoBitmap");
                }
            }
        }

        void InitComponents()
        {         
            // Parameter
            ParameterVMs = new ObservableCollection<ParameterVM>();
            headData.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocActions)));
        }

        public ObservableCollection<ParameterVM> ParameterVMs;

        public ICommand RemoveLogoCmd
        {
            get
            {
                // Enabled only while a logo is set. Executing it goes through LogoBitmap, so the
                // document is marked dirty; the LayerVM parameter is not used.
                return _removeLogoCmd
                       ?? (_removeLogoCmd =
                           new RelayCommand<LayerVM>(param => LogoBitmap = null,
                                                     param => LogoBitmap != null));
            }
        }
    }
}
