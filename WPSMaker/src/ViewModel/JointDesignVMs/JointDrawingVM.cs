/*
 * Presents a joint drawing for binding. Most properties read and write straight through to the
 * JointDrawing object, while the view model adds the current design view model, canvas size,
 * dimensioning font size and weld buildup edit mode. Changing the design writes it into the
 * drawing, pushes the stored canvas size and font size into it, resets both external-DXF flags and
 * announces both DXF models as changed. UpdateDrawingDxf asks the drawing to regenerate and then
 * announces both models, and Clear resets everything to an empty state.
 */
using QlmLicenseLib;
using System.Collections.Generic;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    using WPSMaker.Domain;
    using WPSMaker.View;
    using WPSCommon.Util;
    using WW.Cad.Model;
    using System.Drawing;
    using System.Windows;



    public class JointDrawingVM : ViewModelBase
    {
        #region Private fields

        private DesignBaseVM designVM;
        private WeldBuildupUCEditMode wbEditMode;


        #endregion



        /// <summary>
        /// A drawing without a design gets no design view model and no DXF update here.
        /// </summary>
        public JointDrawingVM(JointDataVM jointDataVM, JointDrawing jointDrawing)
        {
            this.JointDataVM = jointDataVM;
            this.JointDrawing = jointDrawing;

            if (this.JointDrawing != null && this.JointDrawing.Design != null)
            {
                // Sets the field rather than DesignVM, so the drawing's design and external flags
                // stay as loaded and no canvas size is pushed.
                this.designVM = DesignBaseVM.CreateDesignVM(this.JointDrawing.Design);
                this.UpdateDrawingDxf();
            }

            // New drawing view models start with the weld buildup editor in Add mode.
            this.WBEditMode = WeldBuildupUCEditMode.Add;
        }


        #region Public properties

        /// <summary>
        /// Kept here so it can be applied again whenever a new design view model is assigned.
        /// </summary>
        public System.Windows.Point CanvasSize { get; private set; }

        public DesignBaseVM DesignVM
        {
            get
            {
                return this.designVM;
            }
            set
            {
                if (this.designVM != value)
                {
                    this.designVM = value;

                    if (this.designVM != null)
                    {
                        // The drawing's design is replaced by the view model's design, then the
                        // canvas size and font size stored here are applied to it.
                        this.JointDrawing.Design = this.designVM.Design;
                        this.SetDesignCanvasSizeAndDimensioningFontSize();
                    }
                    else
                    {
                        this.JointDrawing.Design = null;
                    }

                    // Switching design clears both external flags, so neither drawing counts as
                    // externally supplied any more.
                    this.JointDrawing.IsExternalJDDxf = false;
                    this.JointDrawing.IsExternalWBDxf = false;


                    this.RaisePropertyChanged("DesignVM");
                    this.RaisePropertyChanged("DrawingJDDxf");
                    this.RaisePropertyChanged("DrawingWBDxf");
                }
            }
        }

        public double DimensioningFontSize { get; private set; }

        public Bitmap DrawingJDBmp
        {
            get
            {
                return this.JointDrawing.DrawingJDBmp;
            }
            set
            {
                if (this.JointDrawing.DrawingJDBmp != value)
                {
                    this.JointDrawing.DrawingJDBmp = value;
                    this.RaisePropertyChanged("DrawingJDBmp");
                }
            }
        }

        /// <summary>
        /// Setting a different model also sets IsExternalJDDxf, whereas changing DesignVM resets
        /// it.
        /// </summary>
        public DxfModel DrawingJDDxf
        {
            get
            {
                return this.JointDrawing.DrawingJDDxf;
            }
            set
            {
                if (this.JointDrawing.DrawingJDDxf != value)
                {
                    this.JointDrawing.DrawingJDDxf = value;
                    this.JointDrawing.IsExternalJDDxf = true;
                    this.RaisePropertyChanged("DrawingJDDxf");
                }
            }
        }

        public Bitmap DrawingWBBmp
        {
            get
            {
                return this.JointDrawing.DrawingWBBmp;
            }
            set
            {
                if (this.JointDrawing.DrawingWBBmp != value)
                {
                    this.JointDrawing.DrawingWBBmp = value;
                    this.RaisePropertyChanged("DrawingWBBmp");
                }
            }
        }

        /// <summary>
        /// Works like DrawingJDDxf for the weld buildup model, flagging it as external on change.
        /// </summary>
        public DxfModel DrawingWBDxf
        {
            get
            {
                return this.JointDrawing.DrawingWBDxf;
            }
            set
            {
                if (this.JointDrawing.DrawingWBDxf != value)
                {
                    this.JointDrawing.DrawingWBDxf = value;
                    this.JointDrawing.IsExternalWBDxf = true;
                    this.RaisePropertyChanged("DrawingWBDxf");
                }
            }
        }

        public DxfModelUC DxfModelUC { get; set; }

        /// <summary>
        /// Also announces DrawingJDDxf, so bindings to the model refresh when the flag changes.
        /// </summary>
        public bool IsExternalJDDxf
        {
            get { return this.JointDrawing.IsExternalJDDxf; }
            set
            {
                if (this.JointDrawing.IsExternalJDDxf != value)
                {
                    this.JointDrawing.IsExternalJDDxf = value;
                    this.RaisePropertyChanged("IsExternalJDDxf");
                    this.RaisePropertyChanged("DrawingJDDxf");
                }
            }
        }

        public bool IsExternalWBDxf
        {
            get { return this.JointDrawing.IsExternalWBDxf; }
            set
            {
                if (this.JointDrawing.IsExternalWBDxf != value)
                {
                    this.JointDrawing.IsExternalWBDxf = value;
                    this.RaisePropertyChanged("IsExternalWBDxf");
                    this.RaisePropertyChanged("DrawingWBDxf");
                }
            }
        }

        public JointDataVM JointDataVM { get; private set; }

        public JointDrawing JointDrawing { get; private set; }

        /// <summary>
        /// PreviewRotation and PreviewScaling write through to the drawing's PreviewRotationAngle
        /// and PreviewScaleFactor.
        /// </summary>
        public double PreviewRotation
        {
            get
            {
                return this.JointDrawing.PreviewRotationAngle;
            }
            set
            {
                if (this.JointDrawing.PreviewRotationAngle != value)
                {
                    this.JointDrawing.PreviewRotationAngle = value;
                    this.RaisePropertyChanged("PreviewRotation");
                }
            }
        }

        public double PreviewScaling
        {
            get
            {
                return this.JointDrawing.PreviewScaleFactor;
            }
            set
            {
                if (this.JointDrawing.PreviewScaleFactor != value)
                {
                    this.JointDrawing.PreviewScaleFactor = value;
                    this.RaisePropertyChanged("PreviewScaling");
                }
            }
        }

        public WeldBuildupUCEditMode WBEditMode
        {
            get { return this.wbEditMode; }
            set
            {
                if (this.wbEditMode != value)
                {
                    this.wbEditMode = value;
                    this.RaisePropertyChanged("WBEditMode");
                }
            }
        }

        /// <summary>
        /// Replacing the list raises WBSegments, but adding to or removing from the existing list
        /// raises nothing.
        /// </summary>
        public List<WeldBuildupSegment> WBSegments
        {
            get
            {
                return this.JointDrawing.WBSegments;
            }
            set
            {
                if (this.JointDrawing.WBSegments != value)
                {
                    this.JointDrawing.WBSegments = value;
                    this.RaisePropertyChanged("WBSegments");
                }
            }
        }

        #endregion


        #region Public methods

        /// <summary>
        /// DesignVM is cleared first, which empties the drawing's design. The buildup segments
        /// become a new empty list rather than null, rotation returns to 0 and scaling to 0.85.
        /// </summary>
        public void Clear()
        {
            this.DesignVM = null;
            this.DrawingJDDxf = null;
            this.DrawingJDBmp = null;
            this.DrawingWBDxf = null;
            this.DrawingWBBmp = null;
            this.WBSegments = new List<WeldBuildupSegment>();
            this.PreviewRotation = 0.0;
            this.PreviewScaling = 0.85;
        }



        /// <summary>
        /// Values are stored even when no design is set, and applied later through the DesignVM
        /// setter.
        /// </summary>
        public void SetCanvasSizeAndDimensioningFontSize(System.Windows.Point canvasSize, double dimensioningFontSize)
        {
            this.CanvasSize = canvasSize;
            this.DimensioningFontSize = dimensioningFontSize;

            this.SetDesignCanvasSizeAndDimensioningFontSize();
        }



        public void UpdateBoundsDxf()
        {
            this.JointDrawing.UpdateBoundsDxf();
        }



        /// <summary>
        /// The drawing rebuilds its models first; only then are both DXF properties announced so
        /// views reload the new ones.
        /// </summary>
        public void UpdateDrawingDxf()
        {
            this.JointDrawing.UpdateDrawingDxf();
            this.RaisePropertyChanged("DrawingJDDxf");
            this.RaisePropertyChanged("DrawingWBDxf");
        }

        #endregion



        /// <summary>
        /// Does nothing without a design view model. Before any call to
        /// SetCanvasSizeAndDimensioningFontSize, the values pushed are the defaults: a zero point
        /// and 0.
        /// </summary>
        private void SetDesignCanvasSizeAndDimensioningFontSize()
        {
            if (this.DesignVM != null)
            {
                this.DesignVM.Design.SetCanvasSize(this.CanvasSize);
                this.DesignVM.Design.DimensioningFontSize = this.DimensioningFontSize;
            }
        }
    }
}
