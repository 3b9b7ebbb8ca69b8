/*
 * Drives the joint design dialog. It loads a drawing from a bitmap, DXF or DWG file, opens it in a
 * CAD editor through a temporary DXF file, exports it, picks a parametric design, and nudges the
 * preview rotation and scale. Commands that replace the drawing first ask, when weld buildup
 * segments exist, whether these may be deleted, and stop on a refusal. Every replacement, and
 * every property change of the current design view model, ends in OnDataChanged, which updates the
 * drawing and its bounds and marks the document dirty; rotation and scaling only mark it dirty.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.Domain.Interface;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Domain.JointDesign.Dimension;
using WPSMaker.Util;
using WPSMaker.View.Dialogs;
using WPSMaker.View.Dialogs.JointDesign.CadEditor;
using WPSMaker.ViewModel.JointDesignVMs;
using WW.Cad.IO;
using WW.Cad.Model;

namespace WPSMaker.ViewModel
{
    public class JointDesignDialogVM : ViewModelBase
    {
        private readonly IWpsDocumentActions wpsDocActions;
        private RelayCommand<object> editDxfCommand;
        private RelayCommand<object> exportDxfCommand;
        private RelayCommand<object> importCommand;
        private RelayCommand<object> rotateMinusCommand;
        private RelayCommand<object> rotatePlusCommand;
        private RelayCommand<object> scaleMinusCommand;
        private RelayCommand<object> scalePlusCommand;
        private RelayCommand<DesignType> selectDesignCommand;

        public JointDesignDialogVM(JointDrawingVM jointDrawingVM, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            JointDrawingVM = jointDrawingVM;
            // Property changes of the existing design update the drawing. Designs chosen later get
            // their own subscription in SelectDesignCommand.
            if (JointDrawingVM.DesignVM != null)
            {
                JointDrawingVM.DesignVM.PropertyChanged +=
                    delegate { OnDataChanged(); };
            }
        }

        public JointDrawingVM JointDrawingVM { get; private set; }

        /// <summary>
        /// Returns true without asking when there are no weld buildup segments. Otherwise it shows
        /// a modal question owned by the first application window, and only the first button,
        /// Delete, gives Result 0 and lets the caller go on.
        /// </summary>
        private bool AskDeleteWeldBuildup()
        {
            bool doReset = true;
            if (JointDrawingVM.WBSegments.Count > 0)
            {
                // Sicherheitsabfrage: Schweißlageaufteilung wird gelöscht
                var dlgWBDelete = new UniformMessageDialog(
                    "dlg.wb.AskDeleteWeldBuildup",
                    "dlg.wb.windowtitle",
                    new BitmapImage(
                        new Uri("pack://application:,,,/WPSMaker;component/Resources/Icons/Cancel.png")), true,
                    new[] { "Delete", "Cancel" }) { Owner = Application.Current.Windows[0] };
                dlgWBDelete.ShowDialog();
                doReset = (dlgWBDelete.Result == 0);
            }
            return doReset;
        }

        /// <summary>
        /// The file is read before Clear, so a file that cannot be loaded throws with the current
        /// drawing intact. The joint design and weld buildup drawings each get their own copy of
        /// the image.
        /// </summary>
        private void importBmp(string filename)
        {
            var bmpTemp = new Bitmap(filename);
            JointDrawingVM.Clear();
            JointDrawingVM.DrawingJDBmp = new Bitmap(bmpTemp);
            JointDrawingVM.DrawingWBBmp = new Bitmap(bmpTemp);
            OnDataChanged();
        }

        /// <summary>
        /// Reading the file twice gives two independent models, so stripping dimensions from the
        /// weld buildup copy leaves the joint design copy with its dimensions. Both reads happen
        /// before Clear, so a failed read leaves the current drawing as it was.
        /// </summary>
        private void importDxf(string filename)
        {
            DxfModel dxfJD = CadReader.Read(filename);
            DxfModel dxfWB = CadReader.Read(filename);
            DimensionFilter.RemoveDimensions(dxfWB);
            JointDrawingVM.Clear();
            JointDrawingVM.DrawingJDDxf = dxfJD;
            JointDrawingVM.IsExternalJDDxf = true;
            JointDrawingVM.DrawingWBDxf = dxfWB;
            JointDrawingVM.IsExternalWBDxf = true;
            OnDataChanged();
        }

        /// <summary>
        /// Called after every change of drawing content. It calls UpdateDrawingDxf first, then
        /// UpdateBoundsDxf, then marks the document dirty.
        /// </summary>
        private void OnDataChanged()
        {
            JointDrawingVM.UpdateDrawingDxf();
            JointDrawingVM.UpdateBoundsDxf();
            wpsDocActions.MakeDirty();
        }

        #region ExportDxfCommand

        public ICommand ExportDxfCommand
        {
            get
            {
                if (exportDxfCommand == null)
                {
                    exportDxfCommand =
                        new RelayCommand<object>(
                            param =>
                                {
                                    var dialog = new System.Windows.Forms.SaveFileDialog();
                                    dialog.Filter = UILocalizer.Instance.Localize("ui.FileDialogSaveDrawingFilter");
                                    if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                                    {
                                        // The command is disabled without a drawing, but the model
                                        // is checked again after the file dialog; a missing
                                        // drawing ends the command without writing.
                                        if (JointDrawingVM.DrawingJDDxf == null)
                                        {
                                            return;
                                        }
                                        try
                                        {
                                            DxfWriter.Write(dialog.FileName, JointDrawingVM.DrawingJDDxf);
                                        }
                                        catch (Exception ex)
                                        {
                                            // Write failures are reported with the localized save
                                            // error and do not escape the command.
                                            ErrorHandling.DisplayErrorMessage("ui.SorryTheFileCouldNotBeSaved", ex, true);
                                        }
                                    }
                                },
                            param => JointDrawingVM.DrawingJDDxf != null);
                }
                return exportDxfCommand;
            }
        }

        #endregion

        #region Edit dxf command

        public ICommand EditDxfCommand
        {
            get
            {
                if (editDxfCommand == null)
                {
                    // Enabled only while no bitmap drawing is loaded.
                    editDxfCommand = new RelayCommand<object>(
                        delegate
                            {
                                string tempFile = null;
                                try
                                {
                                    // Schweißlageaufteilung löschen?
                                    if (!AskDeleteWeldBuildup())
                                    {
                                        return;
                                    }

                                    DxfModel dxfModel = JointDrawingVM.DrawingJDDxf;
                                    bool addedDimensionStylesRequired = false;
                                    // Without a drawing, the editor starts from an empty model
                                    // with dimension text height 3.0 and arrow size 6.0, and
                                    // addedDimensionStylesRequired is passed to the editor as
                                    // true.
                                    if (dxfModel == null)
                                    {
                                        dxfModel = new DxfModel();
                                        dxfModel.DefaultDimensionStyle.TextHeight = 3.0;
                                        dxfModel.DefaultDimensionStyle.ArrowSize = 6.0;
                                        addedDimensionStylesRequired = true;
                                    }
                                    // GetTempFileName creates a uniquely named empty file.
                                    // Deleting it and creating a directory under the same path
                                    // gives a fresh folder, so the fixed file name below cannot
                                    // clash with another run.
                                    string tempFolder = Path.GetTempFileName();
                                    File.Delete(tempFolder);

                                    tempFile = Path.Combine(Directory.CreateDirectory(tempFolder).FullName,
                                                            "WPS Maker Joint Design.dxf");
                                    DxfWriter.Write(tempFile, dxfModel);
                                    using (var dlgCadEditor = new JointDesignEditorDialog(tempFile, addedDimensionStylesRequired))
                                    {
                                        // The editor is owned by the second application window if
                                        // there is one; otherwise ElementAtOrDefault gives null
                                        // and the editor has no owner.
                                        dlgCadEditor.Owner =
                                            Application.Current.Windows.Cast<Window>(). ElementAtOrDefault(1);
                                        dlgCadEditor.ShowDialog();
                                    }
                                    // Whatever the editor left in the temp file is re-imported
                                    // after it closes, once the weld buildup deletion was
                                    // confirmed, which replaces both drawings through Clear.
                                    importDxf(tempFile);
                                }
                                catch (Exception ex)
                                {
                                    // Any failure, including reading the edited file back, shows
                                    // the save error message.
                                    ErrorHandling.DisplayErrorMessage("ui.SorryTheFileCouldNotBeSaved", ex, true);
                                }
                                finally
                                {
                                    // Only the temp file is deleted, and errors while deleting it
                                    // are swallowed without a report.
                                    try
                                    {
                                        if (tempFile != null)
                                        {
                                            File.Delete(tempFile);
                                        }
                                    }
                                        // ReSharper disable once EmptyGeneralCatchClause
                                    catch (Exception)
                                    {
                                    }
                                }
                            },
                        param => JointDrawingVM.DrawingJDBmp == null);
                }
                return editDxfCommand;
            }
        }

        #endregion

        #region ImportCommand

        public ICommand ImportCommand
        {
            get
            {
                if (importCommand == null)
                {
                    importCommand = new RelayCommand<object>(
                        delegate
                            {
                                // Schweißlageaufteilung löschen?
                                if (!AskDeleteWeldBuildup())
                                {
                                    return;
                                }

                                var dialog = new System.Windows.Forms.OpenFileDialog();
                                dialog.Filter = UILocalizer.Instance.LocalizeWithUIPrefix("FileDialogOpenDrawingFilter");
                                dialog.RestoreDirectory = true;
                                dialog.Multiselect = false;
                                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                                {
                                    try
                                    {
                                        // The extension check ignores case: "Plan.DWG" gives
                                        // ".dwg" and goes to the CAD reader, while any other
                                        // extension is loaded as an image.
                                        string ext = Path.GetExtension(dialog.FileName).ToLowerInvariant();
                                        if (ext == ".dxf" || ext == ".dwg")
                                        {
                                            importDxf(dialog.FileName);
                                        }
                                        else
                                        {
                                            importBmp(dialog.FileName);
                                        }
                                    }
                                    catch (Exception)
                                    {
                                        // Any exception from either import is reported as a format
                                        // problem, and the exception itself is not passed on.
                                        ErrorHandling.DisplayErrorMessage(
                                            "ui.dlg.jd.SorryThereWasAProblemWithTheFileFormat", null, true);
                                    }
                                }
                            });
                }
                return importCommand;
            }
        }

        #endregion

        #region RotateMinusCommand

        public ICommand RotateMinusCommand
        {
            get
            {
                if (rotateMinusCommand == null)
                {
                    rotateMinusCommand = new RelayCommand<object>(delegate
                                                                      {
                                                                          // Each click turns the preview by one degree,
                                                                          // converted to radians. The angle has no limit.
                                                                          JointDrawingVM.PreviewRotation -=
                                                                              AngleOperations.DegreeToRad(1);
                                                                          wpsDocActions.MakeDirty();
                                                                      });
                }
                return rotateMinusCommand;
            }
        }

        #endregion

        #region RotatePlusCommand

        public ICommand RotatePlusCommand
        {
            get
            {
                if (rotatePlusCommand == null)
                {
                    rotatePlusCommand = new RelayCommand<object>(delegate
                                                                     {
                                                                         JointDrawingVM.PreviewRotation +=
                                                                             AngleOperations.DegreeToRad(1);
                                                                         wpsDocActions.MakeDirty();
                                                                     });
                }
                return rotatePlusCommand;
            }
        }

        #endregion

        #region ScaleMinusCommand

        public ICommand ScaleMinusCommand
        {
            get
            {
                if (scaleMinusCommand == null)
                {
                    scaleMinusCommand = new RelayCommand<object>(delegate
                                                                     {
                                                                         // Steps by 0.05 and clamps at 0.5, so from 0.52 the
                                                                         // result 0.47 becomes 0.5.
                                                                         double scale = JointDrawingVM.PreviewScaling;
                                                                         scale -= 0.05;

                                                                         if (scale < 0.5)
                                                                         {
                                                                             scale = 0.5;
                                                                         }
                                                                         JointDrawingVM.PreviewScaling = scale;
                                                                         wpsDocActions.MakeDirty();
                                                                     });
                }
                return scaleMinusCommand;
            }
        }

        #endregion

        #region ScalePlusCommand

        public ICommand ScalePlusCommand
        {
            get
            {
                if (scalePlusCommand == null)
                {
                    scalePlusCommand = new RelayCommand<object>(delegate
                                                                    {
                                                                        // Steps by 0.05 and clamps at 5.0, so from 4.98 the
                                                                        // result 5.03 becomes 5.
                                                                        double scale = JointDrawingVM.PreviewScaling;
                                                                        scale += 0.05;

                                                                        if (scale > 5.0)
                                                                        {
                                                                            scale = 5;
                                                                        }
                                                                        JointDrawingVM.PreviewScaling = scale;
                                                                        wpsDocActions.MakeDirty();
                                                                    });
                }
                return scalePlusCommand;
            }
        }

        #endregion

        #region SelectDesignCommand

        public ICommand SelectDesignCommand
        {
            get
            {
                if (selectDesignCommand == null)
                {
                    selectDesignCommand = new RelayCommand<DesignType>(param =>
                                                                           {
                                                                               // Schweißlageaufteilung löschen?
                                                                               if (!AskDeleteWeldBuildup())
                                                                               {
                                                                                   return;
                                                                               }

                                                                               // The design is created before Clear. The fresh
                                                                               // design view model is subscribed so later parameter
                                                                               // edits also run OnDataChanged, and the final
                                                                               // OnDataChanged call updates the drawing for the new
                                                                               // design.
                                                                               DesignBase design =
                                                                                   DesignBase.CreateDesign(param);
                                                                               JointDrawingVM.Clear();
                                                                               JointDrawingVM.DesignVM =
                                                                                   DesignBaseVM.CreateDesignVM(design);
                                                                               JointDrawingVM.DesignVM.
                                                                                   PropertyChanged +=
                                                                                   delegate { OnDataChanged(); };
                                                                               OnDataChanged();
                                                                           });
                }
                return selectDesignCommand;
            }
        }

        #endregion
    }
}
