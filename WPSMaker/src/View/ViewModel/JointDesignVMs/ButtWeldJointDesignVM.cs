/*
 * View model for a butt weld joint that keeps two pick lists of component types in step with the
 * design's allowed pairs. The left list holds every type that appears on either side of any pair
 * in PossibleCombinations. The right list holds only the types paired with the current left
 * choice. Choosing a left type refreshes the right list first, clears a right choice that is no
 * longer allowed, and then hands the type to SetDefaultComponent for slot 1. Gap and DeltaY pass
 * straight through to the ButtWeldDesign and notify only when the value changes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class ButtWeldJointDesignVM : DesignBaseVM
	{
		#region [Ctor]

		public ButtWeldJointDesignVM(ButtWeldDesign design)
			: base(design)
		{
			// Both collections must exist before RefreshPossibleComponentsLeft runs, because that
			// method clears and fills them.
			possibleComponentsLeft = new ObservableCollection<ComponentType>();
			possibleComponentsRight = new ObservableCollection<ComponentType>();
			RefreshPossibleComponentsLeft();
		}

		#endregion [Ctor]

		#region Fields

		private ObservableCollection<ComponentType> possibleComponentsLeft;
		private ObservableCollection<ComponentType> possibleComponentsRight;

		#endregion Fields

		#region Properties

		public double Gap
		{
			// The `as` cast gives null if Design is not a ButtWeldDesign, and reading Gap then
			// throws.
			get { return (Design as ButtWeldDesign).Gap; }
			set
			{
				if ((Design as ButtWeldDesign).Gap != value)
				{
					(Design as ButtWeldDesign).Gap = value;
					OnPropertyChanged("Gap");
				}
			}
		}

		public double DeltaY
		{
			get { return (Design as ButtWeldDesign).DeltaY; }
			set
			{
				if ((Design as ButtWeldDesign).DeltaY != value)
				{
					(Design as ButtWeldDesign).DeltaY = value;
					OnPropertyChanged("DeltaY");
				}
			}
		}

		public ComponentType? SelectedComponentTypeLeft
		{
			get
			{
				if (Design.Component1 != null)
				{
					return Design.Component1.Type;
				}
				else
				{
					return null;
				}
			}
			set
			{
				// Choosing the type already in Component1 does nothing. A null value drops
				// Component1VM instead, and no notification for this property is raised here.
				if (value != null && (Design.Component1 == null || Design.Component1.Type != value.Value))
				{
					// The right list is rebuilt before the check below, so the check sees the
					// pairs allowed for the new left type. For example, with pairs (Y,Y),
					// (Y,Plate) and (U,Pipe), choosing Plate leaves only Y on the right.
					RefreshPossibleComponentsRight(value.Value);
					if (SelectedComponentTypeRight != null && !PossibleComponentsRight.Contains(SelectedComponentTypeRight.Value))
					{
						// Assigning null goes through the right setter's null branch, which sets
						// Component2VM to null.
						SelectedComponentTypeRight = null;
					}
					SetDefaultComponent(value.Value, 1);
					OnPropertyChanged("SelectedComponentTypeLeft");
				}
				else if (value == null)
				{
					Component1VM = null;
				}
			}
		}

		public ComponentType? SelectedComponentTypeRight
		{
			get
			{
				if (Design.Component2 != null)
				{
					return Design.Component2.Type;
				}
				else
				{
					return null;
				}
			}
			set
			{
				if (value != null && (Design.Component2 == null || Design.Component2.Type != value))
				{
					SetDefaultComponent(value.Value, 2);
					OnPropertyChanged("SelectedComponentTypeRight");
				}
				else if (value == null)
				{
					Component2VM = null;
				}
			}
		}

		#endregion Properties

		#region Methods

		private void RefreshPossibleComponentsLeft()
		{
			// For pairs (Y,Y), (Y,Plate) and (U,Pipe), comp1 is {Y,U} and comp2 is {Y,Plate,Pipe}.
			// Union keeps first-seen order, so the left list becomes Y, U, Plate, Pipe.
			IEnumerable<ComponentType> comp1 = (Design as ButtWeldDesign).PossibleCombinations.Select(tuple => tuple.Item1).Distinct();
			IEnumerable<ComponentType> comp2 = (Design as ButtWeldDesign).PossibleCombinations.Select(tuple => tuple.Item2).Distinct();
			IEnumerable<ComponentType> comp = comp1.Union(comp2);

			possibleComponentsLeft.Clear();
			foreach (ComponentType c in comp)
			{
				possibleComponentsLeft.Add(c);
			}

			// At construction this passes the current Component1 type, or null when there is no
			// Component1.
			RefreshPossibleComponentsRight(SelectedComponentTypeLeft);
		}

		private void RefreshPossibleComponentsRight(ComponentType? componentTypeLeft)
		{
			// Matches are taken from both tuple slots, so order within a pair does not matter.
			// With a null left type, the lifted comparison is never true, and the right list ends
			// up empty.
			IEnumerable<ComponentType> comp1 = (Design as ButtWeldDesign).PossibleCombinations.Where(tuple => componentTypeLeft == tuple.Item2).Select(tuple => tuple.Item1).Distinct();
			IEnumerable<ComponentType> comp2 = (Design as ButtWeldDesign).PossibleCombinations.Where(tuple => componentTypeLeft == tuple.Item1).Select(tuple => tuple.Item2).Distinct();
			IEnumerable<ComponentType> comp = comp1.Union(comp2);

			//Remove
			List<ComponentType> removed = new List<ComponentType>();
			// Stale items go into a separate list before removal, because changing an
			// ObservableCollection while iterating it throws InvalidOperationException. comp is a
			// lazy query, so each Contains call evaluates it again.
			foreach (ComponentType c in possibleComponentsRight)
			{
				if (!comp.Contains(c)) { removed.Add(c); }
			}
			foreach (ComponentType c in removed)
			{
				possibleComponentsRight.Remove(c);
			}

			//Add
			foreach (ComponentType c in comp)
			{
				// Items that are still valid keep their place, and only new types are appended at
				// the end.
				if (!possibleComponentsRight.Contains(c))
				{
					possibleComponentsRight.Add(c);
				}
			}
		}

		#endregion Methods

		#region Commands

		/// <summary>
		/// The same collection instance lives as long as the view model, so bound views see changes
		/// through collection notifications.
		/// </summary>
		public ObservableCollection<ComponentType> PossibleComponentsLeft
		{
			get { return possibleComponentsLeft; }
		}

		public ObservableCollection<ComponentType> PossibleComponentsRight
		{
			get { return possibleComponentsRight; }
		}

		#endregion Commands
	}
}
