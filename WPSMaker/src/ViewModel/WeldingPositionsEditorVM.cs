/*
 * Lets the user pick welding positions for one parameter by checking boxes in a fixed list.
 * Positions already in the parameter's values start checked. Each check or uncheck rebuilds the
 * parameter's values from all checked positions, in list order, then raises a change notification
 * for Value and marks the parameter modified. Each position view model also loads up to nine
 * preview images from disk by its designation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util;
using WPSMaker.Domain;

namespace WPSMaker.ViewModel
{
    public class WeldingPositionsEditorVM : WPSCommon.Util.ViewModelBase
    {
        private ParameterVM weldingPositionsParameterVM;

        public WeldingPositionsEditorVM(ParameterVM weldingPositionsParameterVM)
        {
            this.weldingPositionsParameterVM = weldingPositionsParameterVM;

            InitComponents();
            RegisterEventHandlers();
        }

        public List<WeldingPositionVM> WeldingPositions { get; private set; }

        private void HandleSelectionChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Values are rebuilt from scratch on every change, so any stored value that is not one
            // of the twelve listed designations is dropped at the first change.
            weldingPositionsParameterVM.NativeValues.Clear();
            
            // The foreach order is significant. We want to keep the order of the
            // weldingPositionsParameterVM.NativeValues constant because it is used
            // to export the welding positions string.
            foreach (var wp in WeldingPositions)
            {
                // Example: checking PC and then PA still yields PA, PC, because the loop follows
                // list order, not click order.
                if (wp.IsChecked)
                {
                    weldingPositionsParameterVM.NativeValues.Add(wp.Designation);
                }
            }
            // NativeValues is changed in place, so the Value notification is raised by hand for
            // bindings to refresh.
            weldingPositionsParameterVM.RaisePropertyChanged("Value");
            weldingPositionsParameterVM.MakeDirty();
        }

        /// <summary>
        /// Initial checks are set before RegisterEventHandlers runs, so opening the editor neither
        /// rewrites the values nor marks the parameter modified.
        /// </summary>
        private void InitComponents()
        {
            WeldingPositions = new List<WeldingPositionVM>();
            WeldingPositions.Add(new WeldingPositionVM("PA"));
            WeldingPositions.Add(new WeldingPositionVM("PB"));
            WeldingPositions.Add(new WeldingPositionVM("PC"));
            WeldingPositions.Add(new WeldingPositionVM("PD"));
            WeldingPositions.Add(new WeldingPositionVM("PE"));
            WeldingPositions.Add(new WeldingPositionVM("PF"));
            WeldingPositions.Add(new WeldingPositionVM("PG"));
            WeldingPositions.Add(new WeldingPositionVM("PH"));
            WeldingPositions.Add(new WeldingPositionVM("PJ"));
            WeldingPositions.Add(new WeldingPositionVM("PK"));
            WeldingPositions.Add(new WeldingPositionVM("H-L045"));
            WeldingPositions.Add(new WeldingPositionVM("J-L045"));

            foreach (var wp in WeldingPositions)
            {
                if (weldingPositionsParameterVM.NativeValues.Contains(wp.Designation))
                {
                    wp.IsChecked = true;
                }
            }
        }

        private void RegisterEventHandlers()
        {
            foreach (var wp in WeldingPositions)
            {
                wp.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(HandleSelectionChanged);
            }
        }
    }



    public class WeldingPositionVM : WPSCommon.Util.ViewModelBase
    {
        private string _designation;
        private bool _isChecked;
        private string weldingPosition;

        public WeldingPositionVM(string weldingPostion)
        {
            weldingPosition = weldingPostion;
            InitComponents();
        }

        public string Designation 
        {
            get { return _designation; }
            set { SetProperty(ref _designation, value, "Designation"); }
        }

        public List<System.Windows.Controls.Image> Images { get; private set; }
        public bool IsChecked 
        {
            get { return _isChecked; }
            set { SetProperty(ref _isChecked, value, "IsChecked"); }
        }

        /// <summary>
        /// Probes file names built as path plus designation plus "-" plus 1 to 9 plus ".jpg", for
        /// example "PA-1.jpg" up to "PA-9.jpg", and skips any that do not exist, so the list can be
        /// empty. Each found image is decoded at 100 by 100 pixels and shown at the configured
        /// image size.
        /// </summary>
        private List<System.Windows.Controls.Image> getImagesForWeldingPosition(string wp)
        {
            List<System.Windows.Controls.Image> imgList = new List<System.Windows.Controls.Image>();
            for (int i = 1; i < 10; i++)
            {
                string filename = WPSCommon.Util.ResourceValues.Dialogs.WeldingPositions.WELDING_POSITION_IMAGES_PATH 
                    + wp + "-" + i.ToString() + ".jpg";
                if(System.IO.File.Exists(filename))
                {
                    System.Windows.Controls.Image img = new System.Windows.Controls.Image();
                    img.Width = WPSCommon.Util.ResourceValues.Dialogs.WeldingPositions.IMAGE_SIZE;
                    img.Height = WPSCommon.Util.ResourceValues.Dialogs.WeldingPositions.IMAGE_SIZE;
                    System.Windows.Media.Imaging.BitmapImage bmpImg = 
                        new System.Windows.Media.Imaging.BitmapImage();
                    bmpImg.BeginInit();
                    bmpImg.UriSource = new Uri(filename);
                    bmpImg.DecodePixelWidth = 100;
                    bmpImg.DecodePixelHeight = 100;
                    bmpImg.EndInit();
                    img.Source = bmpImg;

                    imgList.Add(img);
                }
            }
            return imgList;
        }

        private void InitComponents()
        {
            Images = getImagesForWeldingPosition(weldingPosition);
            _designation = weldingPosition;
        }
    }
}
