/*
 * Supplies the commands for the joint design dialog. These cover importing a DXF/DWG or bitmap
 * drawing, exporting or externally editing the DXF, picking a predefined design, and nudging
 * preview rotation and scale. Design changes flow through OnDataChanged, which regenerates the DXF
 * drawing and its bounds and marks the document dirty. The constructor subscribes to any existing
 * design view model, and SelectDesignCommand subscribes to each new one. Import and design
 * selection first ask before discarding an existing weld buildup.
 */
using System;
using WPSCommon.Util;
using WPSMaker.Util;
using System.Windows.Input;
using WPSMaker.Domain.JointDesign;
using WPSMaker.View.ViewModel.JointDesignVMs;
using System.ComponentModel;
using WW.Cad.Model;
using System.Windows.Forms;

namespace WPSMaker.View.ViewModel
{
    public class JointDesignDialogVM : PropertyChangedBase ,INotifyPropertyChanged
    {
       
        public JointDrawingVM JointDrawingVM { get; private set; }

        RelayCommand<object> importCommand;
        RelayCommand<object> exportDxfCommand;
        RelayCommand<object> editDxfCommand;
        RelayCommand<Design.DesignType> selectDesignCommand;
        RelayCommand<object> rotateMinusCommand;
        RelayCommand<object> rotatePlusCommand;
        RelayCommand<object> scaleMinusCommand;
        RelayCommand<object> scalePlusCommand;

        public JointDesignDialogVM(JointDrawingVM jointDrawingVM)
        {
            this.JointDrawingVM = jointDrawingVM;
            if (this.JointDrawingVM.DesignVM != null)
            {
                this.JointDrawingVM.DesignVM.PropertyChanged += (o, e) =>
                {
                    this.OnDataChanged();
                };
            }
        }

        /// <summary>
        /// Runs on any data change. It redraws before recomputing bounds, then flags the owning
        /// document as modified.
        /// </summary>
        private void OnDataChanged()
        {
            this.JointDrawingVM.UpdateDrawingDxf();
            this.JointDrawingVM.UpdateBoundsDxf();
            this.JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
        }


        /// <summary>
        /// Returns true when there are no weld buildup segments, so nothing is lost, or when the
        /// user answers Yes.
        /// </summary>
        private bool AskDeleteWeldBuildup()
        {
            bool ask = true;
            if (this.JointDrawingVM.WBSegments.Count > 0)
            {
                ask = System.Windows.MessageBox.Show(LocalizationManager.Instance.Localize("AskDeleteWeldBuildup"),
                   LocalizationManager.Instance.Localize("WPSMaker"), System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) == System.Windows.MessageBoxResult.Yes;
            }
            return ask;
        }

        private void importDxf(string filename)
        {
           
            // The file is read before Clear, so a read failure leaves the current drawing intact;
            // ImportCommand catches and reports the exception.
            var model = WW.Cad.IO.CadReader.Read(filename);
                   this.JointDrawingVM.Clear();
                    this.JointDrawingVM.DrawingJDDxf = model ;
                    this.JointDrawingVM.IsExternalJDDxf = true;

                    // The same model object serves as both the joint drawing and the weld buildup
                    // drawing.
                    this.JointDrawingVM.DrawingWBDxf = model;
                    this.JointDrawingVM.IsExternalWBDxf = true;

                    this.OnDataChanged();

        }

        private void importBmp(string filename)
        {
            // Loading happens before Clear, for the same reason as in importDxf. Each drawing then
            // gets its own copy of the bitmap rather than a shared one.
            var bitmap = new System.Drawing.Bitmap(filename);
                   this.JointDrawingVM.Clear();
                    this.JointDrawingVM.DrawingJDBmp = new System.Drawing.Bitmap(bitmap);

                    this.JointDrawingVM.DrawingWBBmp = new System.Drawing.Bitmap(bitmap);

                    this.OnDataChanged();
        }

        public ICommand ImportCommand
        {
            get
            {
                if (this.importCommand == null)
                {
                    Action<object> action = (param) =>
                    {
                        if (!this.AskDeleteWeldBuildup())
                            return;

                        OpenFileDialog file = new OpenFileDialog();

                        file.Filter = LocalizationManager.Instance.Localize("FileDialogOpenDrawingFilter");
                        file.RestoreDirectory = true;
                        file.Multiselect = false;


                        if (file.ShowDialog() == DialogResult.OK)
                        {
                            try
                            {
                                // Only ".dxf" and ".dwg" (case-insensitive) go to the CAD reader.
                                // Any other extension, including unknown ones, is tried as a
                                // bitmap.
                                switch (System.IO.Path.GetExtension(file.FileName).ToLowerInvariant())
                                {
                                    case ".dxf":
                                    case ".dwg":                                        
                                        importDxf(file.FileName);                                       
                                        break;                           
                                    default:    
                                        importBmp(file.FileName);
                                        break;
                                }


                            }
                            catch (Exception e)
                            {
                                System.Windows.MessageBox.Show(e.Message, LocalizationManager.Instance.Localize("WPSMaker"),
                                    System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                            }



                        }

                    };
                    this.importCommand = new RelayCommand<object>(action);
                }
                return this.importCommand;
            }
        }

        public ICommand ExportDxfCommand
        {
            get
            {
                if (this.exportDxfCommand == null)
                {
                    Action<object> action = (param) =>
                    {                      
                        SaveFileDialog file = new SaveFileDialog();

                        file.Filter = LocalizationManager.Instance.Localize("FileDialogSaveDrawingFilter");
                        if (file.ShowDialog() == DialogResult.OK)
                        {
                            // With no DXF drawing (for example, a bitmap import), nothing is
                            // written even though the user confirmed a file name.
                            if (this.JointDrawingVM.DrawingJDDxf != null)
                            {
                                WW.Cad.IO.DxfWriter.Write(file.FileName, this.JointDrawingVM.DrawingJDDxf);
                            }                          
                        }

                    };
                    this.exportDxfCommand = new RelayCommand<object>(action);
                }
                return this.exportDxfCommand;
            }
        }

        public ICommand EditDxfCommand
        {
            get
            {
                if (this.editDxfCommand == null)
                {
                    Action<object> action = (param) =>
                    {
                        if (!FileType.IsKnown(".dxf"))
                        {
                            WPSMaker.View.Dialogs.ExternalDXFEditorNotFound dialog = new Dialogs.ExternalDXFEditorNotFound();
                            // Owns the dialog by the second-to-last open window, so at least two
                            // application windows must be open here.
                            dialog.Owner = System.Windows.Application.Current.Windows[System.Windows.Application.Current.Windows.Count - 2];
                            dialog.ShowDialog();
                            return;
                        }
                        SaveFileDialog file = new SaveFileDialog();

                        file.Filter = "Drawing|*.dxf";

                        if (file.ShowDialog() == DialogResult.OK)
                        {
                            if (this.JointDrawingVM.DrawingJDDxf != null)
                            {
                                WW.Cad.IO.DxfWriter.Write(file.FileName, this.JointDrawingVM.DrawingJDDxf);

                                try
                                {
                                    // Opening the file path hands it to the program registered for
                                    // .dxf files. Failures are reported through ErrorHandling
                                    // instead of ending the command.
                                    System.Diagnostics.Process.Start(file.FileName);
                                }
                                catch (Exception e)
                                {
                                    ErrorHandling.DisplayErrorMessage("MsgBoxErrorExternalDXFEditor", e, true);
                                }
                            }
                        }

                    };
                    this.editDxfCommand = new RelayCommand<object>(action);
                }
                return this.editDxfCommand;
            }
        }

        public ICommand SelectDesignCommand
        {
            get
            {
                if (this.selectDesignCommand == null)
                {
                    Action<Design.DesignType> action = (param) =>
                    {
                        if (!this.AskDeleteWeldBuildup())
                            return;


                        // The new design view model replaces the old one after Clear. Its
                        // PropertyChanged is hooked so later edits redraw, and OnDataChanged runs
                        // once to draw the new design right away.
                        Design.DesignBase design = Design.DesignBase.CreateDesign(param);
                        this.JointDrawingVM.Clear();
                        this.JointDrawingVM.DesignVM = DesignBaseVM.CreateDesignVM(design);
                        this.JointDrawingVM.DesignVM.PropertyChanged += (o, e) =>
                        {
                            this.OnDataChanged();
                        };
                        this.OnDataChanged();
                        

                    };
                    this.selectDesignCommand = new RelayCommand<Design.DesignType>(action);
                }
                return this.selectDesignCommand;
            }
        }

        public ICommand RotateMinusCommand
        {
            get
            {
                if (this.rotateMinusCommand == null)
                {
                    Action<object> action = (param) =>
                    {

                        // Turns the preview by 1 degree, converted to radians. There is no limit
                        // on rotation, and it marks the document dirty without redrawing the DXF.
                        this.JointDrawingVM.PreviewRotation -= AngleOperations.DegreeToRad(1.0);
                        this.JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
                       

                    };

                    this.rotateMinusCommand = new RelayCommand<object>(action);
                }
                return this.rotateMinusCommand;
            }
        }

        public ICommand RotatePlusCommand
        {
            get
            {
                if (this.rotatePlusCommand == null)
                {
                    Action<object> action = (param) =>
                    {
                        this.JointDrawingVM.PreviewRotation += AngleOperations.DegreeToRad(1.0);
                        this.JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
                        
                    };

                    this.rotatePlusCommand = new RelayCommand<object>(action);
                }
                return this.rotatePlusCommand;
            }
        }

        public ICommand ScaleMinusCommand
        {
            get
            {
                if (this.scaleMinusCommand == null)
                {
                    Action<object> action = (param) =>
                    {

                        var scaling=this.JointDrawingVM.PreviewScaling;
                            
                        // Steps down by 0.05, with a lower limit of 0.5. Example: 0.52 goes to
                        // 0.47, which is clamped to 0.5.
                        scaling -=0.05;
                        if(scaling<0.5)
                            scaling = 0.5;

                        this.JointDrawingVM.PreviewScaling =scaling;
                            
                        this.JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
                    

                    };

                    this.scaleMinusCommand = new RelayCommand<object>(action);
                }
                return this.scaleMinusCommand;
            }
        }

        public ICommand ScalePlusCommand
        {
            get
            {
                if (this.scalePlusCommand == null)
                {
                    Action<object> action = (param) =>
                    {
                        var scaling=this.JointDrawingVM.PreviewScaling;
                            
                        // Steps up by 0.05, with an upper limit of 5. Example: 4.98 goes to 5.03,
                        // which is clamped to 5.
                        scaling +=0.05;
                        if(scaling>5)
                            scaling = 5;

                        this.JointDrawingVM.PreviewScaling =scaling;

                        this.JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
                    };

                    this.scalePlusCommand = new RelayCommand<object>(action);
                }
                return this.scalePlusCommand;
            }
        }
    }
}
