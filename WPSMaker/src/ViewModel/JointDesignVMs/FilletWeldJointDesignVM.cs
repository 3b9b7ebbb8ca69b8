/*
 * Exposes a fillet weld design to the view. Angle, Gap, the top component type and the plate
 * orientation command call OnDataChanged(true) when they act. The string sizes ASizeL and ASizeR
 * only raise their own property change. The top component lives in the design's second slot, and
 * the types offered for it are the second items of the design's combinations. The orientation
 * command is created on first access and then reused.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.View.Dialogs;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class FilletWeldJointDesignVM : DesignBaseVM
    {
        #region Constants
        private const double relativePlateLength = 3;
        #endregion

        #region Fields

        /// <summary>
        /// Created lazily by SelectPlateOrientationCmd and kept for later gets.
        /// </summary>
        RelayCommand<FilletWeldPlateOrientation> selectPlateOrientationCmd;

        #endregion

        #region Constructors

        public FilletWeldJointDesignVM(FilletWeldDesign design)
            : base(design)
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// Unlike the size strings, a change here also calls OnDataChanged(true), before the
        /// property change is raised.
        /// </summary>
        public double Angle
        {
            get
            {
                return ((FilletWeldDesign)this.Design).Angle;
            }
            set
            {
                if (((FilletWeldDesign)this.Design).Angle != value)
                {
                    ((FilletWeldDesign)this.Design).Angle = value;
                    this.OnDataChanged(true);
                    this.RaisePropertyChanged("Angle");
                }
            }
        }

        /// <summary>
        /// Compared as strings by value. A change only raises ASizeL and does not call
        /// OnDataChanged.
        /// </summary>
        public string ASizeL
        {
            get
            {
                return ((FilletWeldDesign)this.Design).ASizeL;
            }
            set
            {
                if (((FilletWeldDesign)this.Design).ASizeL != value)
                {
                    ((FilletWeldDesign)this.Design).ASizeL = value;
                    this.RaisePropertyChanged("ASizeL");
                }
            }
        }

        public string ASizeR
        {
            get
            {
                return ((FilletWeldDesign)this.Design).ASizeR;
            }
            set
            {
                if (((FilletWeldDesign)this.Design).ASizeR != value)
                {
                    ((FilletWeldDesign)this.Design).ASizeR = value;
                    this.RaisePropertyChanged("ASizeR");
                }
            }
        }

        public double Gap
        {
            get
            {
                return ((FilletWeldDesign)this.Design).Gap;
            }
            set
            {
                if (((FilletWeldDesign)this.Design).Gap != value)
                {
                    ((FilletWeldDesign)this.Design).Gap = value;
                    this.OnDataChanged(true);
                    this.RaisePropertyChanged("Gap");
                }
            }
        }

        /// <summary>
        /// Takes the second item of every combination with no Distinct, so (Plate, Y) and (X, Y)
        /// offer Y twice. Each get builds a new deferred query over PossibleCombinations.
        /// </summary>
        public IEnumerable<ComponentType> PossibleComponentsTop
        {
            get
            {
                return this.Design.PossibleCombinations.
                    Select<Tuple<ComponentType, ComponentType>, ComponentType>(t => t.Item2);
            }
        }

        /// <summary>
        /// This selection maps to the design's second component slot, the one passed to
        /// SetDefaultComponent.
        /// </summary>
        public ComponentType? SelectedComponentType
        {
            get
            {
                if (this.Design.Component2 != null)
                {
                    return this.Design.Component2.Type;
                }
                return null;
            }
            set
            {
                // A null value is ignored here, so the current top component stays. Choosing the
                // same type again is also ignored.
                if (value.HasValue)
                {
                    if (this.Design.Component2 == null || this.Design.Component2.Type != value.Value)
                    {
                        this.SetDefaultComponent(value.Value, 2);
                        this.OnDataChanged(true);
                        this.RaisePropertyChanged("SelectedComponentType");
                    }
                }
            }
        }


        /// <summary>
        /// The command argument is the orientation to apply. Every execution calls
        /// OnDataChanged(true), even when the orientation is unchanged.
        /// </summary>
        public ICommand SelectPlateOrientationCmd
        {
            get
            {
                if (this.selectPlateOrientationCmd == null)
                {
                    // The command is created once and cached. Its action sets the orientation
                    // and reports the design changed, so the drawing is redrawn.
                    this.selectPlateOrientationCmd = new RelayCommand<FilletWeldPlateOrientation>(new Action<FilletWeldPlateOrientation>((arg) =>
                        {
                            ((FilletWeldDesign)this.Design).PlateOrientation = arg;
                            this.OnDataChanged(true);
                        }));
                }
                return this.selectPlateOrientationCmd;
            }
        }
        #endregion
        #region Overrides

        /// <summary>
        /// Marks the fillet weld choice in the dialog.
        /// </summary>
        public override void InitSelectDesignButtonIsChecked(JointDesignDialog dialog)
        {
            dialog.FilletWeldRadioButton.IsChecked = true;
        }

        #endregion
    }
}
