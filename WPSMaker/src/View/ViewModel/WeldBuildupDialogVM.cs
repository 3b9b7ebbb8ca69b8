/*
 * Drives the weld buildup dialog through a shared JointDrawingVM, with commands that replace,
 * clear or switch the edit mode of the buildup drawing held there. Every change marks the owning
 * WPS document dirty. Import routes .dxf and .dwg files to the CAD reader and every other file to
 * bitmap loading. Import and clear both reset the buildup segments to an empty list and then call
 * OnDataChanged, which regenerates the drawing before setting the dirty flag. Commands are created
 * lazily on first access and reused afterwards.
 */
using System;
using System.Collections.Generic;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.View.ViewModel.JointDesignVMs;
using WPSMaker.View.ViewModel;
using WPSMaker.Domain;

namespace WPSMaker.View.ViewModel
{
    /// <summary>
    /// Manages the view model for the joint drawing in the weld buildup dialog.
    /// </summary>
    public class WeldBuildupDialogVM
    {
        // --------------------------------------------------
        // Constructors
        // --------------------------------------------------
        public WeldBuildupDialogVM(JointDrawingVM jointDrawingVM)
        {
            JointDrawingVM = jointDrawingVM;
        }

        // --------------------------------------------------
        // Methods
        // --------------------------------------------------
        void OnDataChanged()
        {
            // Redraws first and then flags the document as modified; this is the shared final step
            // of both imports and of clear.
            JointDrawingVM.UpdateDrawingDxf();
            JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
        }

        void importDxf(string filename)
        {
            // If reading fails, the exception reaches ImportCommand's empty catch before any
            // property is assigned, so the current drawing stays unchanged.
            var dxfModel = WW.Cad.IO.CadReader.Read(filename);
            JointDrawingVM.DrawingWBDxf = dxfModel;
            // Marks the DXF as supplied from a file (clear resets the flag to false) and drops any
            // bitmap, so the DXF is the only buildup drawing held.
            JointDrawingVM.IsExternalWBDxf = true;
            JointDrawingVM.DrawingWBBmp = null;
            JointDrawingVM.WBSegments = new List<WPSMaker.Domain.WeldBuildupSegment>();
            OnDataChanged();
        }

        void importBmp(string filename)
        {
            using (var bitmap = new System.Drawing.Bitmap(filename))
            {
                JointDrawingVM.DrawingWBDxf = null;
                // The loaded bitmap is copied before the using block disposes it, because GDI+
                // keeps the source file locked while a file-backed Bitmap lives.
                JointDrawingVM.DrawingWBBmp = new System.Drawing.Bitmap(bitmap);
            }
            JointDrawingVM.WBSegments = new List<WPSMaker.Domain.WeldBuildupSegment>();
            OnDataChanged();
        }

        bool AskDeleteWeldBuildup()
        {
            bool delete = true;
            // Prompts only when there is something to lose: segments, a bitmap, or a set
            // DrawingJDDxf. When none of these is present, the method returns true without showing
            // a message box.
            if (JointDrawingVM.WBSegments.Count > 0 || JointDrawingVM.DrawingWBBmp != null || JointDrawingVM.DrawingJDDxf != null)
            {
                // Only a Yes answer returns true.
                delete = System.Windows.MessageBox.Show(
                    LocalizationManager.Instance.Localize("AskDeleteWeldBuildup"),
                    LocalizationManager.Instance.Localize("WPSMaker"),
                    System.Windows.MessageBoxButton.YesNo,
                    System.Windows.MessageBoxImage.Question) == System.Windows.MessageBoxResult.Yes;
            }
            return delete;
        }

        // --------------------------------------------------
        // Public Commands
        // --------------------------------------------------

        private RelayCommand<object> importCommand;
        public ICommand ImportCommand
        {
            get
            {
                if (importCommand == null)
                {
                    importCommand = new RelayCommand<object>((param) =>
                    {
                        System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog();

                        // The list of offered file types comes from the localization table entry.
                        dlg.Filter = LocalizationManager.Instance.Localize("FileDialogOpenDrawingFilter");
                        dlg.RestoreDirectory = true;
                        dlg.Multiselect = false;

                        // Cancelling the file dialog leaves everything untouched.
                        if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            try
                            {
                                // The extension is compared case-insensitively, so ".DXF" or ".DWG"
                                // also goes to the CAD import.
                                switch (System.IO.Path.GetExtension(dlg.FileName).ToLowerInvariant())
                                {
                                    case ".dxf":
                                    case ".dwg":
                                        importDxf(dlg.FileName);
                                        break;
                                    // Every other extension is treated as an image. An unreadable
                                    // file makes the Bitmap constructor throw, and the empty catch
                                    // swallows it, so a failed import shows no message and changes
                                    // nothing.
                                    default:
                                        importBmp(dlg.FileName);
                                        break;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                   });
                }
                return importCommand;
            }
        }

        private RelayCommand<WeldBuildupUCEditMode> selectEditCommand;
        public ICommand SelectEditCommand
        {
            get
            {
                if (selectEditCommand == null)
                {
                    // The parameter arrives typed as WeldBuildupUCEditMode. Changing the mode
                    // marks the document dirty but does not redraw.
                    selectEditCommand = new RelayCommand<WeldBuildupUCEditMode>((param) =>
                    {
                        JointDrawingVM.WBEditMode = param;
                        JointDrawingVM.JointDataVM.wpsDocumentVM.Dirty = true;
                    });
                }
                return selectEditCommand;
            }
        }

        private RelayCommand<object> clearCommand;
        public ICommand ClearCommand
        {
            get
            {
                if (clearCommand == null)
                {
                    clearCommand = new RelayCommand<object>((param) =>
                    {
                        // Declining the prompt leaves the drawing as it is.
                        if (!AskDeleteWeldBuildup())
                        {
                            return;
                        }
                        // The DXF, its external flag, the bitmap and the segments are reset
                        // together, so no buildup data survives into the redraw.
                        JointDrawingVM.DrawingWBDxf = null;
                        JointDrawingVM.IsExternalWBDxf = false;
                        JointDrawingVM.DrawingWBBmp = null;
                        JointDrawingVM.WBSegments = new List<WPSMaker.Domain.WeldBuildupSegment>();
                        this.OnDataChanged();
                    });
                }
                return clearCommand;
            }
        }

        // --------------------------------------------------
        // Public properties
        // --------------------------------------------------
        public JointDrawingVM JointDrawingVM { get; private set; }
    }
}
