using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Threading;
using System.Windows.Annotations;
using System.Windows.Documents.Serialization;
using WPSMaker.Resources;
using WPSCommon.MessageBox;
using WPSMaker.View;
using System.Windows.Annotations.Storage;
using WPSMaker.Properties;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Logic.JointDesign;
using WPSMaker.Domain.JointDesign.DrawingModel;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.Util.JointDesign;
using System.IO;
using WPSMaker.Domain;
using Path = System.IO.Path;



namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	/// <summary>
	/// Wraps a JointDrawing and raises change notifications for the drawing, its design VM and
	/// preview settings. Every property reads and writes through to the wrapped JointDrawing, so it
	/// must not be null when they are used.
	/// </summary>
	public class JointDrawingVM : DependencyObject, INotifyPropertyChanged
	{
		WPSMaker.Domain.JointDrawing jointDrawing;
		DesignBaseVM designVM;
		WeldBuildupUCEditMode wbEditMode;

		public JointDataVM JointDataVM { get; private set; }

		public JointDrawingVM(JointDataVM jointDataVM, WPSMaker.Domain.JointDrawing jointDrawing)
		{
			this.JointDataVM = jointDataVM;
			this.jointDrawing = jointDrawing;
			// Without a design there is nothing to render, so designVM stays null and no DXF is
			// generated here.
			if (this.jointDrawing != null && this.jointDrawing.Design != null) //check if there is JD data to be shown
			{
				designVM = DesignBaseVM.CreateDesignVM(this.jointDrawing.Design);
				UpdateDrawingDxf();
			}
			// Runs after the DXF update, so a new drawing always starts in Add mode.
			WBEditMode = WeldBuildupUCEditMode.Add;
		}

		/// <summary>
		/// Each setter raises its own notification, so the view is refreshed for every cleared
		/// value. The 0.85 matches the documented default preview scaling.
		/// </summary>
		public void Clear()
		{
			DesignVM = null;
			DrawingJDDxf = null;
			DrawingJDBmp = null;
			DrawingWBDxf = null;
			DrawingWBBmp = null;
			WBSegments = new List<WeldBuildupSegment>();
			PreviewRotation = 0;
			PreviewScaling = .85;
		}

		/// <summary>
		/// Update DXF of the drawing. 
		/// </summary>
		public void UpdateDrawingDxf()
		{
			// The getters read straight from jointDrawing, so both DXF properties are announced
			// after it regenerates.
			jointDrawing.UpdateDrawingDxf();
			OnPropertyChanged("DrawingJDDxf");
			OnPropertyChanged("DrawingWBDxf");
		}

		/// <summary>
		/// Update bounds DXF of the drawing. 
		/// </summary>
		public void UpdateBoundsDxf()
		{
			jointDrawing.UpdateBoundsDxf();
		}



		/// <summary>
		/// The VM of the joint design.
		/// </summary>
		public DesignBaseVM DesignVM
		{
			get
			{
				return designVM;
			}
			set
			{
				// Reference comparison only, so assigning the same VM again skips the reset of the
				// external DXF flags.
				if (designVM != value)
				{
					designVM = value;
					if (designVM != null)
					{
						jointDrawing.Design = designVM.Design;
					}
					else
					{
						jointDrawing.Design = null;
					}
					// A new design invalidates any imported DXF, so both drawings go back to
					// generated mode.
					jointDrawing.IsExternalJDDxf = false;
					jointDrawing.IsExternalWBDxf = false;
					OnPropertyChanged("DesignVM");
					OnPropertyChanged("DrawingJDDxf");
					OnPropertyChanged("DrawingWBDxf");
				}
			}
		}

		/// <summary>
		/// If true the drawing is generated from external DXF.
		/// </summary>
		public bool IsExternalJDDxf
		{
			get
			{
				return jointDrawing.IsExternalJDDxf;
			}
			set
			{
				if (jointDrawing.IsExternalJDDxf != value)
				{
					jointDrawing.IsExternalJDDxf = value;
					OnPropertyChanged("IsExternalJDDxf");
					OnPropertyChanged("DrawingJDDxf");
				}
			}
		}

		/// <summary>
		/// The DXF of the drawing.
		/// </summary>
		public WW.Cad.Model.DxfModel DrawingJDDxf
		{
			get
			{
				return jointDrawing.DrawingJDDxf;
			}
			set
			{
				if (jointDrawing.DrawingJDDxf != value)
				{
					jointDrawing.DrawingJDDxf = value;
					// Assigning a DXF directly marks it as external. A later design change resets
					// this flag.
					jointDrawing.IsExternalJDDxf = true;
					OnPropertyChanged("DrawingJDDxf");
				}
			}
		}

		/// <summary>
		/// The bitmap of the drawing.
		/// </summary>
		public System.Drawing.Bitmap DrawingJDBmp
		{
			get
			{
				return jointDrawing.DrawingJDBmp;
			}
			set
			{
				if (jointDrawing.DrawingJDBmp != value)
				{
					jointDrawing.DrawingJDBmp = value;
					OnPropertyChanged("DrawingJDBmp");
				}
			}
		}

		public bool IsExternalWBDxf
		{
			get
			{
				return jointDrawing.IsExternalWBDxf;
			}
			set
			{
				if (jointDrawing.IsExternalWBDxf != value)
				{
					jointDrawing.IsExternalWBDxf = value;
					OnPropertyChanged("IsExternalWBDxf");
					OnPropertyChanged("DrawingWBDxf");
				}
			}
		}

		public WW.Cad.Model.DxfModel DrawingWBDxf
		{
			get
			{
				return jointDrawing.DrawingWBDxf;
			}
			set
			{
				if (jointDrawing.DrawingWBDxf != value)
				{
					jointDrawing.DrawingWBDxf = value;
					// Same rule as DrawingJDDxf: a directly set buildup DXF counts as external.
					jointDrawing.IsExternalWBDxf = true;
					OnPropertyChanged("DrawingWBDxf");
				}
			}
		}

		public System.Drawing.Bitmap DrawingWBBmp
		{
			get
			{
				return jointDrawing.DrawingWBBmp;
			}
			set
			{
				if (jointDrawing.DrawingWBBmp != value)
				{
					jointDrawing.DrawingWBBmp = value;
					OnPropertyChanged("DrawingWBBmp");
				}
			}
		}

		/// <summary>
		/// Collection of segments in the weld buildup.
		/// </summary>
		public List<WeldBuildupSegment> WBSegments
		{
			get
			{
				return jointDrawing.WBSegments;
			}
			set
			{
				// Reference comparison, so changes made inside the same list raise no
				// notification.
				if (jointDrawing.WBSegments != value)
				{
					jointDrawing.WBSegments = value;
					OnPropertyChanged("WBSegments");
				}
			}
		}

		/// <summary>
		/// Edit mode of the wild buildup used przy the usercontrol.
		/// </summary>
		public WeldBuildupUCEditMode WBEditMode
		{
			get
			{
				return wbEditMode;
			}
			set
			{
				if (wbEditMode != value)
				{
					wbEditMode = value;
					OnPropertyChanged("WBEditMode");
				}
			}
		}

		/// <summary>
		/// Degrees PreviewRotation, if not 0 then the preview image is rotated.
		/// </summary>
		public double PreviewRotation
		{
			get
			{
				return jointDrawing.PreviewRotationAngle;
			}
			set
			{
				if (jointDrawing.PreviewRotationAngle != value)
				{
					jointDrawing.PreviewRotationAngle = value;
					OnPropertyChanged("PreviewRotation");
				}
			}
		}

		/// <summary>
		/// Scaling factor to be applied to the preview drawing scale. Default is 0.85 when drawing is fit on paper.
		/// </summary>
		public double PreviewScaling
		{
			get
			{
				return jointDrawing.PreviewScaleFactor;
			}
			set
			{
				if (jointDrawing.PreviewScaleFactor != value)
				{
					jointDrawing.PreviewScaleFactor = value;
					OnPropertyChanged("PreviewScaling");
				}
			}
		}

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Every name is checked first, so a misspelled name throws instead of failing silently.
		/// </summary>
		public virtual void OnPropertyChanged(string propertyName)
		{
			VerifyPropertyName(propertyName);
			PropertyChangedEventHandler handler = PropertyChanged;
			if (handler != null)
			{
				handler(this, new PropertyChangedEventArgs(propertyName));
			}
		}

		/// <summary>
		/// Checks that this object has a public property with the given name.
		/// </summary>
		public void VerifyPropertyName(string propertyName)
		{
			// Looks up public properties through TypeDescriptor. An unknown name throws a plain
			// Exception.
			if (TypeDescriptor.GetProperties(this)[propertyName] == null)
			{
				throw new Exception("Invalid property name: " + propertyName);
			}
		}
	}
}
