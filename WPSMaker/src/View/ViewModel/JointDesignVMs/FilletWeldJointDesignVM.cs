/*
 * View model for a fillet weld joint. It exposes gap, angle and the two size strings of the
 * FilletWeldDesign, each notifying only on change. It also offers the list of top component types
 * and lets the user pick one for slot 2 through SetDefaultComponent. A cached command sets the
 * plate orientation, which the constructor first forces to Centered.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class FilletWeldJointDesignVM : DesignBaseVM
	{
		#region [Ctor]

		public FilletWeldJointDesignVM(FilletWeldDesign design)
			: base(design)
		{
			// Any orientation already stored on the design is overwritten whenever the view model
			// is created.
			design.PlateOrientation = FilletWeldPlateOrientation.Centered;
		}

		#endregion [Ctor]

		#region Fields
		private RelayCommand<FilletWeldPlateOrientation> selectPlateOrientationCmd;
		#endregion Fields

		#region Properties

		public double Gap
		{
			get { return (Design as FilletWeldDesign).Gap; }
			set
			{
				if ((Design as FilletWeldDesign).Gap != value)
				{
					(Design as FilletWeldDesign).Gap = value;
					OnPropertyChanged("Gap");
				}
			}
		}

		public double Angle
		{
			get { return (Design as FilletWeldDesign).Angle; }
			set
			{
				if ((Design as FilletWeldDesign).Angle != value)
				{
					(Design as FilletWeldDesign).Angle = value;
					OnPropertyChanged("Angle");
				}
			}
		}

		public string ASizeL
		{
			get { return (Design as FilletWeldDesign).ASizeL; }
			set
			{
				// String inequality compares by value, so assigning an equal string raises no
				// notification.
				if ((Design as FilletWeldDesign).ASizeL != value)
				{
					(Design as FilletWeldDesign).ASizeL = value;
					OnPropertyChanged("ASizeL");
				}
			}
		}

		public string ASizeR
		{
			get { return (Design as FilletWeldDesign).ASizeR; }
			set
			{
				if ((Design as FilletWeldDesign).ASizeR != value)
				{
					(Design as FilletWeldDesign).ASizeR = value;
					OnPropertyChanged("ASizeR");
				}
			}
		}

		public IEnumerable<ComponentType> PossibleComponentsTop
		{
			// The second item of each pair is read on every get, with no Distinct. A type appears
			// once for each pair that carries it, for example twice for (Plate,Y) and (Pipe,Y).
			get { return Design.PossibleCombinations.Select(t => t.Item2); }
		}

		public ComponentType? SelectedComponentType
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
				// A null value matches neither branch, so clearing the selection leaves Component2
				// and its view model as they are.
				if (value != null && (Design.Component2 == null || Design.Component2.Type != value.Value))
				{
					SetDefaultComponent(value.Value, 2);
					OnPropertyChanged("SelectedComponentType");
				}
			}
		}

		public ICommand SelectPlateOrientationCmd
		{
			get
			{
				// The command is created on first access and reused afterwards. Its action writes
				// PlateOrientation directly, and no property notification is raised here.
				return selectPlateOrientationCmd ?? (selectPlateOrientationCmd = new RelayCommand<FilletWeldPlateOrientation>(arg =>
					{
						(Design as FilletWeldDesign).PlateOrientation = arg;
					}
				));
			}
		}
		#endregion Properties
	}
}
