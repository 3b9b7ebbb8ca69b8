/*
 * Wraps one domain Layer for binding. It builds ParameterVMs and ParameterGroupVMs from the layer,
 * plus a WeldingProcessVM when the layer has a process. When the domain layer reports a
 * welding-process change, it replaces that VM and writes the joined process names of all the
 * joint's layers into the weld data's "WeldingProcess" parameter. It then notifies the joint's
 * process properties and rebuilds the document. A change to the pass-number parameter raises Name.
 * A change to the weaving type regenerates the parameter groups and rebuilds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using WPSCommon.Util;
using System.Collections.ObjectModel;

namespace WPSMaker.View.ViewModel
{
	/// <summary>
	/// A single layer of a joint.
	/// </summary>
	public class LayerVM : PropertyChangedBase
	{
		//Parameter ID (Name) of the welding process parameter 
		const string WELDING_PROCESS_PARAMETER_NAME = "WeldingProcess";
		//Parameter ID (Name) of the pass number parameter
		const string PASS_NUMBER_PARAMETER_NAME = "TestPassNumber";

		#region Revit graph layout ============ Private variables ===========

		WpsDocumentVM wpsDocumentVM;
		WPSMaker.View.Controller.WpsDocumentBuilder wpsDocumentBuilder;
		WPSMaker.Domain.Layer layer;
		ParameterVM passNumber;
		ParameterVM weavingTypeVM;

		#endregion Common private variables
		#region Revit graph layout =============== Common Propperties ==========

		/// <summary>
		/// Layer which is being edited with this Layer VM:
		/// </summary>
		public WPSMaker.Domain.Layer Layer { get { return this.layer; } }

		//apply update of weld data WeldingProcess to given WpsDocumentVM;
		public void UpdateWeldDataWeldingProcess()
		{
			// The document display setting picks whether processes are listed by Number or by
			// ShortName.
			bool showAsNumber = this.wpsDocumentVM.WpsDocument.DocumentSettings.Display.ProcessAsNumber;
			string process = "";
			List<string> names = new List<string>();
			// Walks every layer of the document's joint, not just this one, and keeps distinct
			// names in first-seen order. For example, layers with short names A, B, A give "A, B".
			foreach (var layer in this.wpsDocumentVM.JointDataVM.LayerVMs)
			{
				if (layer.WeldingProcessVM != null)
					if (showAsNumber) //add name in requested format
					{
						if (!names.Contains(layer.WeldingProcessVM.Number))
							names.Add(layer.WeldingProcessVM.Number.ToString());
					}
					else
					{
						if (!names.Contains(layer.WeldingProcessVM.ShortName))
							names.Add(layer.WeldingProcessVM.ShortName);
					}
			}
			foreach (var name in names)
			{
				// A separator goes only between names. If no layer has a process, the empty string
				// is still written.
				if (process.Length != 0)
					process += ", ";
				process += name;
			}

			// The result is used without a null check, so the weld data must hold a parameter with
			// this name.
			ParameterVM parameterVM = ModelTreeHelper.GetParameterVMForName(WELDING_PROCESS_PARAMETER_NAME, this.wpsDocumentVM.WeldDataVM.ParameterVMs);
			parameterVM.Value = process;
		}

		public LayerVM(WPSMaker.Domain.Layer layer, WpsDocumentVM wpsDocumentVM, WPSMaker.View.Controller.WpsDocumentBuilder wpsDocumentBuilder)
		{
			this.wpsDocumentVM = wpsDocumentVM;
			this.wpsDocumentBuilder = wpsDocumentBuilder;

			this.layer = layer;

			this.ParameterVMs = new ObservableCollection<ParameterVM>();
			this.ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();
			// ParameterVMs are filled first because the pass-number lookup below searches them.
			layer.Parameters.ForEach(e => this.ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, this)));
			// The field is set directly, so construction neither raises WeldingProcessVM nor marks
			// the document dirty.
			if (layer.WeldingProcess != null)
				this._weldingProcessVM = new WeldingProcessVM(layer.WeldingProcess, wpsDocumentVM, this);
			foreach (WPSMaker.Domain.ParameterGroup parameterGroup in layer.ParameterGroups)
				this.ParameterGroupVMs.Add(new ParameterGroupVM(parameterGroup, wpsDocumentVM, this));
			layer.PropertyChanged += (s, e) =>
			{
				// The domain property name is matched against the same constant used as the weld
				// data parameter name.
				if (e.PropertyName == WELDING_PROCESS_PARAMETER_NAME)
				{
					// Going through the setter marks the document dirty before the combined
					// process text is rebuilt.
					this.WeldingProcessVM = new WeldingProcessVM(layer.WeldingProcess, wpsDocumentVM, this);
					this.UpdateWeldDataWeldingProcess(); //update the WeldData.Parameters.WeldingProcess tho combo of WeldingProcessVM 
					wpsDocumentVM.JointDataVM.OnPropertyChanged("IsHasLayerProcess123");
					wpsDocumentVM.JointDataVM.OnPropertyChanged("LayerVMsWithProcess123");
					wpsDocumentBuilder.BuildDocument();
				}
			};

			// This lookup result is subscribed to without a null check, so the pass-number
			// parameter must exist. The weaving lookup below is checked for null instead.
			passNumber = ModelTreeHelper.GetParameterVMForName(PASS_NUMBER_PARAMETER_NAME, this.ParameterVMs);
			passNumber.PropertyChanged += (s, e) =>
			{
				if (e.PropertyName == "Value")
				{
					// Name returns this parameter's Value, so bindings on Name are refreshed here.
					OnPropertyChanged("Name");
				}
			};
			weavingTypeVM = ModelTreeHelper.FindParameterVMForName("WeavingType", ParameterVMs);
			if (weavingTypeVM != null)
				weavingTypeVM.PropertyChanged += (s, e) =>
				{
					if (e.PropertyName == "Value")
					{
						// After the domain weaving parameters are updated, the group view models
						// are discarded and recreated from layer.ParameterGroups, so they match
						// what the domain now holds.
						WPSMaker.Logic.LayerLogic.UpdateWeavingParameters(this.layer);
						this.ParameterGroupVMs.Clear();
						foreach (WPSMaker.Domain.ParameterGroup parameterGroup in layer.ParameterGroups)
							this.ParameterGroupVMs.Add(new ParameterGroupVM(parameterGroup, wpsDocumentVM, this));
						wpsDocumentBuilder.BuildDocument();
					}
				};
		}

		public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }
		WeldingProcessVM _weldingProcessVM;
		public WeldingProcessVM WeldingProcessVM
		{
			get
			{
				return _weldingProcessVM;
			}
			set
			{
				// Raises and marks the document dirty only on a real change of instance.
				if (_weldingProcessVM != value)
				{
					_weldingProcessVM = value;
					OnPropertyChanged("WeldingProcessVM");
					wpsDocumentVM.Dirty = true;
				}
			}
		}
		public ObservableCollection<ParameterGroupVM> ParameterGroupVMs { get; private set; }

		/// <summary>
		/// Returns the pass number.
		/// </summary>
		public string Name
		{
			get
			{
				return passNumber.Value;
			}
		}

		/// <summary>
		/// Only raises HeatInput, because HeatInput is recomputed on every read.
		/// </summary>
		public void UpdateHeatInput()
		{
			OnPropertyChanged("HeatInput");
		}
		
		public string HeatInput
		{
			get
			{
				// A null result shows as an empty string. Equal bounds show one value, and
				// different bounds show a range, each with at most three decimals and no trailing
				// zeros. For example, (1.2, 1.2) gives "1.2", and (0.8, 1.23456) gives "0.8 -
				// 1.235", using the current culture's separator.
				Tuple<double, double> heatInput = WPSMaker.Logic.WpsDocumentLogic.CalculateHeatInput(this.layer, wpsDocumentVM.WpsDocument);

				if (heatInput == null)
					return "";

				if (heatInput.Item1 == heatInput.Item2)
					return string.Format("{0:0.###}", heatInput.Item1);
				else
					return string.Format("{0:0.###} - {1:0.###}", heatInput.Item1, heatInput.Item2);
			}
		}

		#endregion Common Propperties =========== Common Propperties ==========
	}
}
