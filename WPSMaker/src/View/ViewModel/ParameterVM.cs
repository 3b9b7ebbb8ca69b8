/*
 * Adapts one Parameter domain object for WPF binding. It turns the parameter's values, labels and
 * units into localized strings, and its metadata decides which editing controls are visible. Reads
 * go through LocalizationManager and ParameterValueUtil, while writes reverse-localize text before
 * storing it on the parameter and then raise change notifications. Most user-facing writes call
 * MakeDirty so the owning WpsDocumentVM, when one was given, is flagged as changed. A Value change
 * also tells the optional LayerVM to re-read HeatInput.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using WPSMaker.Domain;
using WPSMaker.Util;
using System.Windows;
using System.Collections.ObjectModel;
using WPSCommon.Util;

namespace WPSMaker.View.ViewModel
{
    public class ParameterVM : PropertyChangedBase, INotifyPropertyChanged
    {
        private const string INTERVAL_REGEX = @"^(?<Min>\d+[,\.]?\d*)\s*(-\s*(?<Max>\d+[,\.]?\d*))?$";
        WpsDocumentVM wpsDocumentVM;

        public WpsDocumentVM WpsDocumentVM
        {
            get { return wpsDocumentVM; }
        }

        LayerVM layerVM;

        Parameter parameter;
        public Parameter Parameter
        {
            get { return parameter; }
        }

        private Boolean _valueGenerated;
      
        /// <summary>
        /// Both view-model references are optional; without them, edits still reach the parameter
        /// but flag no document and notify no layer. The two preset lists are filled here once,
        /// each entry converted with ToString and localized.
        /// </summary>
        public ParameterVM(Parameter parameter, WpsDocumentVM wpsDocumentVM = null, LayerVM layerVM = null)
        {
            this.layerVM = layerVM;
            this.parameter = parameter;
            this.wpsDocumentVM = wpsDocumentVM;
            
            ComboBoxValuePresents = new ObservableCollection<string>();
            parameter.Metadata.ValuePresents.ForEach(e => ComboBoxValuePresents.Add(LocalizationManager.Instance.Localize(e.ToString())));

            ComboBoxUnitPresents = new ObservableCollection<string>();
            parameter.Metadata.UnitPresents.ForEach(e => ComboBoxUnitPresents.Add(LocalizationManager.Instance.Localize(e.ToString())));
        }

        /// <summary>
        /// Does nothing when the view model was built without a document view model.
        /// </summary>
        public void MakeDirty()
        {
            if (wpsDocumentVM != null)
            {
                wpsDocumentVM.Dirty = true;
            }
        }

        #region Label
        public string NativeName
        {
            get { return parameter.Metadata.Name; }
        }

        public string Name
        {
            get { return LocalizationManager.Instance.Localize(parameter.Metadata.Name); }
        }

        /// <summary>
        /// The same CustomLabelEditable flag picks the source when reading and gates the setter, so
        /// a custom label is only shown or stored when the metadata allows it.
        /// </summary>
        public string Label
        {
            get 
            {
                if (parameter.Metadata.CustomLabelEditable)
                {
                    return LocalizationManager.Instance.Localize(parameter.CustomLabel);
                }

                return LocalizationManager.Instance.Localize(parameter.Metadata.Name); 
            }
            set
            {
                if (LabelIsEditable)
                {
                    // Stored reverse-localized, so the parameter keeps the native text while the
                    // UI shows the translated one.
                    parameter.CustomLabel = LocalizationManager.Instance.ReverseLocalize(value);

                    OnPropertyChanged("Label");

                    MakeDirty();
                }
            }
        }

        public string LabelWithUnit
        {
            get
            {
                return Label + " " +  LocalizationManager.Instance.Localize(parameter.Unit);
            }
        }

        public Boolean LabelIsEditable
        {
            get { return parameter.Metadata.CustomLabelEditable; }
        }

        public Boolean DefaultCustomLabelIsEditable
        {
            get { return parameter.Metadata.DefaultCustomLabelEditable; }
        }

        public string DefaultCustomLabel
        {
            get 
            {
                return LocalizationManager.Instance.Localize(parameter.Metadata.DefaultCustomLabel);
            }

            // Writes to the parameter's metadata rather than to the parameter itself, and makes no
            // MakeDirty call.
            set
            {
                parameter.Metadata.DefaultCustomLabel = LocalizationManager.Instance.ReverseLocalize(value);
                OnPropertyChanged("DefaultCustomLabel");
            }
        }

        /// <summary>
        /// Visible only when the metadata has no value presets; ComboBoxValueVisibility is its
        /// exact complement, so exactly one of the two value editors is shown.
        /// </summary>
        public Visibility TextBoxValueVisibility
        {
            get
            {
                if (parameter.Metadata.ValuePresents.Count() == 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        #endregion

        #region Value
        /// <summary>
        /// Read and written through ParameterValueUtil with the flag false, while DefaultValue uses
        /// the same helpers with true.
        /// </summary>
        public string Value
        {
            get
            {
                return ParameterValueUtil.GetParameterValue(parameter, false); 
            }            
            set 
            {
                // Comparing against the current formatted text skips the write, the dirty flag and
                // every notification when a binding pushes back an unchanged string.
                if (Value != value)
                {
                    ParameterValueUtil.SetParameterValue(parameter, value, false);

                    MakeDirty();

                    // Lets bindings on the owning layer re-read HeatInput after the value changes;
                    // skipped for parameters built without a layer, such as those created by
                    // PassVM.
                    if ((layerVM != null))
                    {
                        layerVM.OnPropertyChanged("HeatInput");
                    }

                    OnPropertyChanged("Value");
                    // Any differing write through Value clears the generated marker, so a value
                    // flagged as generated loses that flag as soon as it is edited here.
                    ValueGenerated = false;
                }
            }        
        }

        /// <summary>
        /// The setter writes and notifies on every set, with no equality check and no MakeDirty
        /// call.
        /// </summary>
        public string DefaultValue
        {
            get { return ParameterValueUtil.GetParameterValue(parameter, true); }

            set
            {
                ParameterValueUtil.SetParameterValue(parameter, value, true);
                OnPropertyChanged("DefaultValue");
            }
        }

        #region Parameter Natives First Value
        object GetParameterNativeFirstValue(List<object> values)
        {
            if (values.Count > 0)
            {
                return values[0];
            }

            return null;
        }

        /// <summary>
        /// Appends when the list is empty and otherwise overwrites index 0, leaving the other
        /// elements alone: [] becomes [v], and [a, b] becomes [v, b].
        /// </summary>
        void SetParameterNativeFirstValue(object value, List<object> values)
        {
            if (values.Count == 0)
            {
                values.Add(value);
            }
            else
            {
                values[0] = value;
            }
        }
        #endregion

        public object NativeFirstValue
        {
            get { return GetParameterNativeFirstValue(parameter.Values); }

            set
            {
                SetParameterNativeFirstValue(value, parameter.Values);
                MakeDirty();
                OnPropertyChanged("NativeFirstValue");
                // Value is raised as well, so bindings to the text form re-read it after the raw
                // value changes.
                OnPropertyChanged("Value");
            }
        }

        /// <summary>
        /// Applies the same first-element access to the metadata's DefaultValues; it also raises
        /// DefaultValue and does not mark the document dirty.
        /// </summary>
        public object NativeFirstDefaultValue
        {
            get { return GetParameterNativeFirstValue(parameter.Metadata.DefaultValues); }         
            set 
            {
                SetParameterNativeFirstValue(value, parameter.Metadata.DefaultValues);

                OnPropertyChanged("NativeFirstDefaultValue");
                OnPropertyChanged("DefaultValue");
            }
        }

        public List<object> NativeValues
        {
            get { return parameter.Values; }
            set 
            {
                parameter.Values = value;
                OnPropertyChanged("NativeValues");
            }
        }

        public Boolean ValueGenerated
        {
            get { return _valueGenerated; }
            set
            {
                if (_valueGenerated != value)
                {
                    _valueGenerated = value;

                    OnPropertyChanged("ValueGenerated");
                }
            }
        }

        #endregion

        #region Combo Box Value
        public Visibility ComboBoxValueVisibility
        {
            get
            {
                if (parameter.Metadata.ValuePresents.Count() > 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        public Boolean ComboBoxValueIsEditable
        {
            get { return parameter.Metadata.ValueCustomizable; }
        }

        public ObservableCollection<string> ComboBoxValuePresents { get; set; }
        #endregion

        #region Unit
        /// <summary>
        /// Shows the plain unit label only when there are no unit presets; ComboBoxUnitVisiblility
        /// is the complement.
        /// </summary>
        public Visibility LabelUnitVisibility
        {
            get
            {
                if (parameter.Metadata.UnitPresents.Count() == 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        #region Combo Box Unit

        /// <summary>
        /// Uses the same localize-on-read, reverse-localize-on-write round trip as Label. It has no
        /// equality check, so every set marks the document dirty.
        /// </summary>
        public string UnitValue
        {
            get 
            {
                return LocalizationManager.Instance.Localize(parameter.Unit);
            }

            set
            {
                parameter.Unit = LocalizationManager.Instance.ReverseLocalize(value);
                MakeDirty();
                OnPropertyChanged("UnitValue");
            }
        }

        public Visibility ComboBoxUnitVisiblility
        {
            get
            {
                if (parameter.Metadata.UnitPresents.Count() > 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        public Boolean ComboBoxUnitIsEditable
        {
            get { return parameter.Metadata.UnitCustomizable; }
        }

        public ObservableCollection<string> ComboBoxUnitPresents { get; set; }

        #endregion
        #endregion

        #region Labelling
        /// <summary>
        /// Can be reassigned after construction; the Value setter reads it on each change to decide
        /// whether to notify a layer.
        /// </summary>
        public LayerVM LayerVM
        {
            get { return layerVM; }
            set { layerVM = value; }
        }
        #endregion

        public Boolean ReadOnly
        {
            get { return parameter.Metadata.ReadOnly; }
        }

        /// <summary>
        /// The setter is private, so visibility changes only through Hide. It acts only on a real
        /// change, then marks the document dirty and notifies.
        /// </summary>
        public Boolean Hidden
        {
            get
            {
                return parameter.Hidden;
            }
            private set
            {
                if (parameter.Hidden != value)
                {
                    parameter.Hidden = value;

                    MakeDirty();

                    OnPropertyChanged("Hidden");
                }
            }
        }

        /// <summary>
        /// With unhide true the parameter is always shown. Otherwise it is hidden only when Value
        /// is null, empty or whitespace: a Value of "   " hides it, while "120" keeps it shown.
        /// </summary>
        public void Hide(bool unhide)
        {
            if (unhide)
            {
                Hidden = false;

                return;
            }

            if (String.IsNullOrWhiteSpace(Value))
            {
                Hidden = true;
                return;
            }

            Hidden = false;
        }
    }
}
