/*
 * Wraps the document's head data: exposes its parameters for binding and passes the logo bitmap
 * through to the domain object.
 */
using System.ComponentModel;
using System.Drawing.Imaging;

using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Util;

namespace WPSMaker.View.ViewModel
{
    public class HeadDataVM : PropertyChangedBase, INotifyPropertyChanged
    {
        WpsDocumentVM wpsDocumentVM;
        WPSMaker.Domain.HeadData headData;

        public ObservableCollection<ParameterVM> ParameterVMs;

        public HeadDataVM(WPSMaker.Domain.HeadData headData,WpsDocumentVM wpsDocumentVM)
        {
            this.wpsDocumentVM = wpsDocumentVM;
            this.headData = headData;
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            // One ParameterVM per domain parameter, in order, with no layer.
            headData.Parameters.ForEach(e => this.ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, null)));
        }


        /// <summary>
        /// Reads and writes the domain object directly. A change marks the whole document dirty so
        /// it will be saved.
        /// </summary>
        public System.Drawing.Bitmap LogoBitmap
        {
            get
            {
                return this.headData.LogoBitmap;
            }
            set
            {
                if (this.headData.LogoBitmap != value)
                {
                    this.headData.LogoBitmap = value;
                    this.wpsDocumentVM.Dirty = true;
                    this.OnPropertyChanged("LogoBitmap");
                }
            }
        }
    }
}
