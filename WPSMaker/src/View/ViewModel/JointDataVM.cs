/*
 * Wraps a domain JointData for binding. The constructor builds a RemarksVM and a JointDrawingVM,
 * plus one LayerVM and one PassVM for each domain layer and pass. It then subscribes to the domain
 * collections so the view-model lists follow later adds and removals. Layer changes mark the
 * document dirty, ask the WpsDocumentBuilder to rebuild it and raise the computed layer
 * properties. Pass changes only mark the document dirty.
 */
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util;
using System.Collections.ObjectModel;
using WPSMaker.Util;

namespace WPSMaker.View.ViewModel
{
	/// <summary>
	/// Data of a joint. JointData is a combination og everything needed to specify a joint:
	/// Joint data like size, type, etc.., drawinb.
	/// </summary>
	public class JointDataVM : PropertyChangedBase
	{
		#region Revit graph layout ============ Private variables ===========

		WpsDocumentVM _wpsDocumentVM;	//WPS in which this jiont is
		WPSMaker.View.Controller.WpsDocumentBuilder wpsDocumentBuilder;
		RemarksVM _remarkVM;
		JointDesignVMs.JointDrawingVM _jointDrawingVM;


		#endregion
		#region Revit graph layout === Public properties and Constructors ===

		public WpsDocumentVM wpsDocumentVM
		{
			get { return _wpsDocumentVM; }
			private set { _wpsDocumentVM = value; }
		}
		public WPSMaker.Domain.JointData Joint { get; private set; }

		public JointDataVM(WPSMaker.Domain.JointData jointData, WpsDocumentVM wpsDocumentVM, WPSMaker.View.Controller.WpsDocumentBuilder wpsDocumentBuilder)
		{
			this._wpsDocumentVM = wpsDocumentVM;
			this.wpsDocumentBuilder = wpsDocumentBuilder;
			this.Joint = jointData;
			this.RemarkVM = new RemarksVM(jointData.Remark, wpsDocumentVM);
			this.JointDrawingVM = new JointDesignVMs.JointDrawingVM(this, jointData.JointDrawing);

			//Layers:
			this.LayerVMs = new ObservableCollection<LayerVM>();

			// Existing layers are wrapped in domain order before the handler is attached, so only
			// later changes go through it.
			jointData.Layers.ToList().ForEach(e => this.LayerVMs.Add(new LayerVM(e, wpsDocumentVM, wpsDocumentBuilder)));
			//Listen to adding and removing layers
			jointData.Layers.CollectionChanged += (s, e) =>
			{
				// Added layers go in at the event's NewStartingIndex, to sit where the domain
				// collection put them.
				if (e.NewItems != null)
				{
					foreach (Domain.Layer layer in e.NewItems)
					{
						this.LayerVMs.Insert(e.NewStartingIndex, new LayerVM(layer, wpsDocumentVM, wpsDocumentBuilder));
					}
				}
				// Removal matches by reference on the wrapped Layer. With no match, FirstOrDefault
				// gives null and Remove just returns false. A Replace event carries both lists, so
				// both branches run.
				if (e.OldItems != null)
				{
					foreach (Domain.Layer layer in e.OldItems)
					{
						this.LayerVMs.Remove(this.LayerVMs.FirstOrDefault(i => i.Layer == layer));
					}
				}
				// Every layer change rebuilds the document and raises the computed properties
				// again, since they hold no stored value of their own.
				wpsDocumentVM.Dirty = true;
				wpsDocumentBuilder.BuildDocument();
				OnPropertyChanged("IsHasLayer");
				OnPropertyChanged("IsHasLayerProcess123");
				OnPropertyChanged("LayerVMsWithProcess123");
			};

			//Passes:
			this.PassVMs = new ObservableCollection<PassVM>();

			jointData.Passes.ToList().ForEach(e => this.PassVMs.Add(new PassVM(e, wpsDocumentVM)));
			//Listen to adding and removing passes
			jointData.Passes.CollectionChanged += (s, e) =>
			{
				if (e.NewItems != null)
				{
					foreach (Domain.Pass pass in e.NewItems)
					{
						this.PassVMs.Insert(e.NewStartingIndex, new PassVM(pass, wpsDocumentVM));
					}
				}
				if (e.OldItems != null)
				{
					foreach (Domain.Pass pass in e.OldItems)
					{
						this.PassVMs.Remove(this.PassVMs.FirstOrDefault(i => i.Pass == pass));
					}
				}
				wpsDocumentVM.Dirty = true;
			};
		}

		public RemarksVM RemarkVM
		{
			get { return _remarkVM; }
			set
			{
				if (_remarkVM != value)
				{
					_remarkVM = value;
					this.OnPropertyChanged("RemarkVM");
				}
			}
		}
		public JointDesignVMs.JointDrawingVM JointDrawingVM
		{
			get { return _jointDrawingVM; }
			set
			{
				if (_jointDrawingVM != value)
				{
					_jointDrawingVM = value;
					OnPropertyChanged("JointDrawingVM");
				}
			}
		}

		public ObservableCollection<LayerVM> LayerVMs { get; private set; }
		public List<LayerVM> LayerVMsWithProcess123
		{
			get
			{
				// Keeps layers whose process view model has Number equal to the string "123".
				// Layers with no process are left out, and a new list is built on each read.
				return this.LayerVMs.Where(layer => layer.WeldingProcessVM != null && layer.WeldingProcessVM.Number == "123").ToList();
			}
		}
		public ObservableCollection<PassVM> PassVMs { get; private set; }
		public bool IsHasLayer
		{
			get
			{
				if (this.LayerVMs.Count > 0)
					return true;
				return false;
			}
		}
		public bool IsHasLayerProcess123
		{
			get
			{
				if (this.LayerVMsWithProcess123.Count > 0)
					return true;
				return false;
			}
		}

		#endregion
	}
}
