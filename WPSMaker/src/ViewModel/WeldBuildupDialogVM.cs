/*
 * Backs the weld buildup dialog and edits the buildup held by the joint drawing view model. The
 * user can import a DXF or DWG drawing, import a bitmap, clear everything after confirming, or
 * switch the edit mode. Each import or clear replaces the other kind of drawing and resets the
 * drawn segments, then redraws the joint drawing and marks the document modified.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.View;
using WPSMaker.ViewModel.JointDesignVMs;
using WW.Cad.IO;

namespace WPSMaker.ViewModel
{
    public class WeldBuildupDialogVM : WPSCommon.Util.ViewModelBase
    {
        private IWpsDocumentActions wpsDocActions;
        private RelayCommand<object> clearCommand;
        private RelayCommand<object> importCommand;
        private RelayCommand<WeldBuildupUCEditMode> selectEditCommand;

        public WeldBuildupDialogVM(JointDrawingVM jointDrawingVM, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            JointDrawingVM = jointDrawingVM;
        }

        public JointDrawingVM JointDrawingVM { get; private set; }

        /// <summary>
        /// Returns true at once when there are no segments and no imported drawing; otherwise asks
        /// the user and returns true only when the first button, Delete, is chosen, which is result
        /// 0.
        /// </summary>
        private bool AskDeleteWeldBuildup()
        {
            bool delete = true;
            if (JointDrawingVM.WBSegments.Count > 0 || JointDrawingVM.DrawingWBBmp != null || JointDrawingVM.DrawingWBDxf != null)
            {
                UniformMessageDialog dialog = new UniformMessageDialog(
                    "dlg.wb.AskDeleteWeldBuildup",
                    "dlg.wb.windowtitle",
                    new BitmapImage(new Uri("pack://application:,,,/WPSMaker;component/Resources/Icons/Cancel.png")),
                    true,
                    new string[] { "Delete", "Cancel" })
                {
                    Owner = App.Current.Windows[0]
                };
                dialog.ShowDialog();
                delete = dialog.Result == 0;
            }
            return delete;
        }

        #region Import
        private void importBmp(string filename)
        {
            // The loaded bitmap is copied and then disposed, so the stored image does not keep the
            // source file open.
            var importedBmp = new System.Drawing.Bitmap(filename);
            // A bitmap import replaces any DXF drawing and any drawn segments, so only one source
            // of buildup remains.
            JointDrawingVM.DrawingWBDxf = null;
            JointDrawingVM.DrawingWBBmp = new System.Drawing.Bitmap(importedBmp);
            importedBmp.Dispose();
            JointDrawingVM.WBSegments = new List<WeldBuildupSegment>();
            OnDataChanged();
        }

        private void importDxf(string filename)
        {
            JointDrawingVM.DrawingWBDxf = CadReader.Read(filename);
            // Flags the DXF as coming from a file rather than drawn in the dialog; ClearCommand
            // resets this flag.
            JointDrawingVM.IsExternalWBDxf = true;
            JointDrawingVM.DrawingWBBmp = null;
            JointDrawingVM.WBSegments = new List<WeldBuildupSegment>();
            OnDataChanged();
        }
        #endregion

        /// <summary>
        /// Both the redraw and the dirty flag are needed after every change, so every import and
        /// clear ends here.
        /// </summary>
        private void OnDataChanged()
        {
            // Update the weld buildup drawing to reflect the changes the user
            // made to the weldBuildupDialog.
            JointDrawingVM.UpdateDrawingDxf();
            // Mark the whole document as modified in case the user just closes
            // the dialog and not make any more changes.
            wpsDocActions.MakeDirty();
        }
        
        public ICommand ClearCommand
        {
            get
            {
                return GetRelayCommand(ref clearCommand, (param) =>
                    {
                        // Clearing is skipped entirely if the user cancels the confirmation.
                        if (!AskDeleteWeldBuildup()) return;
                        JointDrawingVM.DrawingWBDxf = null;
                        JointDrawingVM.IsExternalWBDxf = false;
                        JointDrawingVM.DrawingWBBmp = null;
                        JointDrawingVM.WBSegments = new List<WeldBuildupSegment>();
                        OnDataChanged();
                    }
                );
            }
        }

        public ICommand ImportCommand
        {
            get
            {
                return GetRelayCommand(ref importCommand, (param) =>
                    {
                        OpenFileDialog dialog = new OpenFileDialog();
                        dialog.Filter = UILocalizer.Instance.Localize("ui.FileDialogOpenDrawingFilter");
                        dialog.RestoreDirectory = true;
                        dialog.Multiselect = false;

                        if (dialog.ShowDialog() == DialogResult.OK)
                        {
                            try
                            {
                                // The extension is lower-cased, so ".DXF" or ".Dwg" also take the
                                // CAD path; every other extension, or none, is loaded as a bitmap.
                                string fileExtension = Path.GetExtension(dialog.FileName).ToLowerInvariant();
                                if (fileExtension == ".dxf" || fileExtension == ".dwg")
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
                                ErrorHandling.DisplayErrorMessage("ui.dlg.jd.SorryThereWasAProblemWithTheFileFormat", null, true);
                            }
                        }
                    }
                );
            }
        }

        public ICommand SelectEditCommand
        {
            get
            {
                return GetRelayCommand(ref selectEditCommand, (param) =>
                    {
                        // The command parameter is the edit mode itself, taken from the button
                        // that was used.
                        JointDrawingVM.WBEditMode = param;
                        wpsDocActions.MakeDirty();
                    }
                );
            }
        }

    }
}
