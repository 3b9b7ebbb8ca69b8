/*
 * Exposes a butt weld design to the view. Gap and DeltaY write through to the design, and two
 * lists limit which component types may be picked on each side. The left list holds every type
 * found in either position of the design's PossibleCombinations. The right list holds the types
 * paired with the current left type, in either order. Picking a left type refreshes the right list
 * first, clears a right selection it no longer allows, then sets the left component. Both
 * selections are read back from the design's components rather than stored here.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.View.Dialogs;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class ButtWeldJointDesignVM : DesignBaseVM
    {
        #region Fields

        /// <summary>
        /// Filled once in the constructor and never replaced, so PossibleComponentsLeft hands out
        /// the same collection each time.
        /// </summary>
        ObservableCollection<ComponentType> possibleComponentsLeft;
        /// <summary>
        /// Edited in place by RefreshPossibleComponentsRight and never replaced.
        /// </summary>
        ObservableCollection<ComponentType> possibleComponentsRight;

        #endregion

        #region Constructors

        /// <summary>
        /// Both collections must exist before the refresh, because it fills the left one and then
        /// edits the right one. If there is no Component1 yet, the right list stays empty.
        /// </summary>
        public ButtWeldJointDesignVM(ButtWeldDesign design)
            : base(design)
        {
            this.possibleComponentsLeft = new ObservableCollection<ComponentType>();
            this.possibleComponentsRight = new ObservableCollection<ComponentType>();
            this.RefreshPossibleComponentsLeft();
        }

        #endregion

        #region Interface

        /// <summary>
        /// The cast relies on the constructor passing a ButtWeldDesign to the base. Writing an
        /// equal value does nothing, so no change is raised.
        /// </summary>
        public double DeltaY
        {
            get
            {
                return ((ButtWeldDesign)this.Design).DeltaY;
            }
            set
            {
                if (((ButtWeldDesign)this.Design).DeltaY != value)
                {
                    ((ButtWeldDesign)this.Design).DeltaY = value;
                    this.RaisePropertyChanged("DeltaY");
                }
            }
        }

        public double Gap
        {
            get
            {
                return ((ButtWeldDesign)this.Design).Gap;
            }
            set
            {
                if (((ButtWeldDesign)this.Design).Gap != value)
                {
                    ((ButtWeldDesign)this.Design).Gap = value;
                    this.RaisePropertyChanged("Gap");
                }
            }
        }

        public ObservableCollection<ComponentType> PossibleComponentsLeft
        {
            get
            {
                return this.possibleComponentsLeft;
            }
        }

        public ObservableCollection<ComponentType> PossibleComponentsRight
        {
            get
            {
                return this.possibleComponentsRight;
            }
        }

        public ComponentType? SelectedComponentTypeLeft
        {
            get
            {
                if (this.Design.Component1 != null)
                {
                    return this.Design.Component1.Type;
                }
                return null;
            }
            set
            {
                // Only a type that differs from the current left component acts. The right list is
                // refreshed before the Contains check so that it reflects the new left type. For
                // example, with combinations (Plate, Y) and (Y, X), choosing Y allows Plate and X,
                // so a right selection of Y is cleared before the left component is set.
                if (value.HasValue)
                {
                    if (this.Design.Component1 == null || this.Design.Component1.Type != value.Value)
                    {
                        this.RefreshPossibleComponentsRight(value.Value);

                        if (this.SelectedComponentTypeRight.HasValue && !this.PossibleComponentsRight.Contains(this.SelectedComponentTypeRight.Value))
                        {
                            // Takes the right setter's null branch, which sets Component2VM to
                            // null.
                            this.SelectedComponentTypeRight = null;
                        }

                        this.SetDefaultComponent(value.Value, 1);
                        this.RaisePropertyChanged("SelectedComponentTypeLeft");
                    }
                }
                else
                {
                    // Null only sets Component1VM to null. The right list and right selection are
                    // left as they are, and no change is raised.
                    this.Component1VM = null;
                }
            }
        }

        public ComponentType? SelectedComponentTypeRight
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
                if (value.HasValue)
                {
                    // Any type is accepted here; membership in PossibleComponentsRight is not
                    // checked.
                    if (this.Design.Component2 == null || this.Design.Component2.Type != value)
                    {
                        this.SetDefaultComponent(value.Value, 2);
                        this.RaisePropertyChanged("SelectedComponentTypeRight");
                    }
                }
                else
                {
                    this.Component2VM = null;
                }
            }
        }

        #endregion

        #region Overrides

        public override void InitSelectDesignButtonIsChecked(JointDesignDialog dialog)
        {
            dialog.ButtWeldRadioButton.IsChecked = true;
        }

        #endregion

        #region Methods

        private void RefreshPossibleComponentsLeft()
        {
            // Pairs can be used either way round, so both positions feed the left list. For
            // example, (Plate, Y) and (Y, X) give Plate, Y and X.
            IEnumerable<ComponentType> leftSideComponents = ((ButtWeldDesign)this.Design).PossibleCombinations.
                Select<Tuple<ComponentType, ComponentType>, ComponentType>(tuple => tuple.Item1).Distinct();

            IEnumerable<ComponentType> rightSideComponents = ((ButtWeldDesign)this.Design).PossibleCombinations.
                Select<Tuple<ComponentType, ComponentType>, ComponentType>(tuple => tuple.Item2).Distinct();

            IEnumerable<ComponentType> possibleComponents = leftSideComponents.Union(rightSideComponents);

            this.possibleComponentsLeft.Clear();

            foreach (ComponentType c in possibleComponents)
            {
                this.possibleComponentsLeft.Add(c);
            }

            this.RefreshPossibleComponentsRight(this.SelectedComponentTypeLeft);
        }

        /// <summary>
        /// A null left type matches no pair, because the lifted == with null is false. The allowed
        /// set is then empty and the list is emptied.
        /// </summary>
        private void RefreshPossibleComponentsRight(ComponentType? componentTypeLeft)
        {
            // If component left is A then component right can be B if tuple A,B exists in possible combinations.
            // Also component right can be A if tuple B,A exists in possible combinations

            IEnumerable<ComponentType> leftSideComponents = ((ButtWeldDesign)this.Design).PossibleCombinations.
                Where<Tuple<ComponentType, ComponentType>>(tuple => componentTypeLeft == tuple.Item2).
                Select<Tuple<ComponentType, ComponentType>, ComponentType>(tuple => tuple.Item1).Distinct();

            IEnumerable<ComponentType> rightSideComponents = ((ButtWeldDesign)this.Design).PossibleCombinations.
                Where<Tuple<ComponentType, ComponentType>>(tuple => componentTypeLeft == tuple.Item1).
                Select<Tuple<ComponentType, ComponentType>, ComponentType>(tuple => tuple.Item2).Distinct();

            // The query is deferred, so each Contains below runs it again over
            // PossibleCombinations.
            IEnumerable<ComponentType> allowedRightside = leftSideComponents.Union(rightSideComponents);

            // Removals are collected first, because removing from the collection while foreach
            // enumerates it would throw InvalidOperationException.
            List<ComponentType> componentTypesToRemove = new List<ComponentType>();

            foreach (ComponentType c in this.possibleComponentsRight)
            {
                if (!allowedRightside.Contains(c))
                {
                    componentTypesToRemove.Add(c);
                }
            }

            foreach (ComponentType c in componentTypesToRemove)
            {
                this.possibleComponentsRight.Remove(c);
            }

            // Only missing types are appended, so types allowed both before and after keep their
            // position instead of being removed and re-added.
            foreach (ComponentType c in allowedRightside)
            {
                if (!this.possibleComponentsRight.Contains(c))
                {
                    this.possibleComponentsRight.Add(c);
                }
            }
        }
        #endregion
    }
}
