#region References

using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;
using WPSMaker.View.Editor;
using WPSCommon.Util.Localization;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Represents the View Model for a parameter.
    /// </summary>
    public class ParameterVM : ViewModelBase
    {
        #region Private Variables

        private const string INTERVAL_REGEX = @"^(?<Min>\d+[,\.]?\d*)\s*(-\s*(?<Max>\d+[,\.]?\d*))?$";

        private Parameter parameter;
        private IWpsDocumentActions wpsDocActions;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of ParameterVM.
        /// </summary>
        /// <param name="parameter">The Parameter to present</param>
        public ParameterVM(Parameter parameter, IWpsDocumentActions wpsDocActions = null)
        {
            this.parameter = parameter;
            // May be null, as the optional parameter allows; MakeDirty checks for that.
            this.wpsDocActions = wpsDocActions;

            InitComponents();
            RegisterEventHandler();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating whether the unit combo box sholud be editable or not.
        /// </summary>
        public bool ComboBoxUnitIsEditable
        {
            get
            {
                return this.parameter.Metadata.UnitCustomizable;
            }
        }

        /// <summary>
        /// Gets the editable combo box alphanumeric presents of the possible parameter units.
        /// </summary>
        public ObservableCollection<string> ComboBoxUnitPresents { get; set; }

        /// <summary>
        /// Gets the visibility of the unit combo box.
        /// </summary>
        public Visibility ComboBoxUnitVisiblility
        {
            get
            {
                // Complements LabelUnitVisibility, so exactly one of unit combo box and unit label
                // is shown.
                if (parameter.Metadata.UnitPresents.Count() > 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the value combo box sholud be editable or not.
        /// </summary>
        public bool ComboBoxValueIsEditable
        {
            get
            {
                return this.parameter.Metadata.ValueCustomizable;
            }
        }

        /// <summary>
        /// Gets the editable combo box alphanumeric presents of the possible parameter values.
        /// </summary>
        public ObservableCollection<string> ComboBoxValuePresents { get; set; }

        /// <summary>
        /// Gets the visibility of the value combo box.
        /// </summary>
        public Visibility ComboBoxValueVisibility
        {
            get
            {
                // Complements TextBoxValueVisibility: a preset list shows the combo box and hides
                // the text box.
                if (parameter.Metadata.ValuePresents.Count > 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Gets the default custom label of the parameter.
        /// </summary>
        public string DefaultCustomLabel
        {
            get
            {
                return DocumentLocalizer.Instance.Localize(parameter.Metadata.DefaultCustomLabel);
            }
            set
            {
                // Stored reverse-localized, so the metadata keeps the language-neutral text and
                // the getter localizes it again.
                parameter.Metadata.DefaultCustomLabel = DocumentLocalizer.Instance.ReverseLocalize(value);
                RaisePropertyChanged("DefaultCustomLabel");
            }
        }

        /// <summary>
        /// Gets the default value of the parameter.
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return ParameterValueUtil.GetParameterValue(parameter, true);
            }
            set
            {
                ParameterValueUtil.SetParameterValue(parameter, value, true);
                RaisePropertyChanged("DefaultValue");
            }
        }

        /// <summary>
        /// Gets the hidden status of the parameter.
        /// </summary>
        public bool Hidden
        {
            get
            {
                return parameter.Hidden;
            }
            private set
            {
                // Unchanged values return early, so repeated Hide calls do not mark the document
                // dirty or raise events.
                if (parameter.Hidden != value)
                {
                    parameter.Hidden = value;
                    MakeDirty();

                    RaisePropertyChanged("Hidden");
                }
            }
        }

        /// <summary>
        /// Gets or sets the label shown to the user in the editor.
        /// </summary>
        public string Label
        {
            get
            {
                // With an editable custom label the user's label is shown; otherwise the metadata
                // name is shown.
                if (parameter.Metadata.CustomLabelEditable)
                {
                    return DocumentLocalizer.Instance.Localize(parameter.CustomLabel);
                }

                return DocumentLocalizer.Instance.Localize(parameter.Metadata.Name);
            }
            set
            {
                // Writes are ignored silently when the label is not editable.
                if (LabelIsEditable)
                {
                    // Stored reverse-localized, like DefaultCustomLabel, so the document does not
                    // depend on the UI language.
                    parameter.CustomLabel = DocumentLocalizer.Instance.ReverseLocalize(value);

                    RaisePropertyChanged("Label");
                    MakeDirty();
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the custom label is editable or not.
        /// </summary>
        public bool LabelIsEditable
        {
            get
            {
                return parameter.Metadata.CustomLabelEditable;
            }
        }

        /// <summary>
        /// Gets the visibility of the text box shown to the user in the editor.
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

        /// <summary>
        /// Gets the label with the unit attached.
        /// </summary>
        public string LabelWithUnit
        {
            get
            {
                // Label, a space, then the localized unit. An empty unit leaves a trailing space.
                return this.Label + " " + DocumentLocalizer.Instance.Localize(this.parameter.Unit);
            }
        }

        /// <summary>
        /// Gets the name of the parameter relevant from the user perspective.
        /// </summary>
        public string Name
        {
            get
            {
                return DocumentLocalizer.Instance.Localize(this.parameter.Metadata.Name);
            }
        }

        /// <summary>
        /// Gets or sets the native first value of the parameter.
        /// </summary>
        public object NativeFirstValue
        {
            get
            {
                return GetParameterNativeFirstValue(parameter.Values);
            }
            set
            {
                // Only the first element is replaced; an empty list gets the value appended. For
                // example, [] becomes [v], and [a, b] becomes [v, b].
                SetParameterNativeFirstValue(value, parameter.Values);

                MakeDirty();

                RaisePropertyChanged("NativeFirstValue");
                // "Value" is raised as well, so the PropertyChanged handler also fires
                // ValueChanged for native edits.
                RaisePropertyChanged("Value");
            }
        }

        /// <summary>
        /// Gets the native NativeName of the parameter.
        /// </summary>
        public string NativeName
        {
            get
            {
                return parameter.NativeName;
            }
        }

        /// <summary>
        /// The parameter this view model edits.
        /// </summary>
        public Parameter Parameter
        {
            get
            {
                return parameter;
            }
        }

        /// <summary>
        /// Gets or sets the native values of the parameter.
        /// </summary>
        public List<object> NativeValues
        {
            get
            {
                return parameter.Values;
            }
            set
            {
                parameter.Values = value;
                RaisePropertyChanged("NativeValues");
            }
        }

        /// <summary>
        /// Gets a value indicating whether the parameter is editable or not.
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return parameter.Metadata.ReadOnly;
            }
        }

        /// <summary>
        /// Gets the visibility of the text box shown to the user in the editor.
        /// </summary>
        public Visibility TextBoxValueVisibility
        {
            get
            {
                if (parameter.Metadata.ValuePresents.Count == 0)
                {
                    return Visibility.Visible;
                }

                return Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Gets or sets the unit of the parameter according to ISO standards relevant from the user perspective.
        /// </summary>
        public string UnitValue
        {
            get
            {
                // Localize
                return DocumentLocalizer.Instance.Localize(this.parameter.Unit);
            }
            set
            {
                // Reverse localize
                this.parameter.Unit = DocumentLocalizer.Instance.ReverseLocalize(value);
                MakeDirty();

                RaisePropertyChanged("UnitValue");
            }
        }

        /// <summary>
        /// Gets the value of the parameter and localizes it.
        /// </summary>
        public string Value
        {
            get
            {
                return ParameterValueUtil.GetParameterValue(parameter, false);
            }
            set
            {
                // Equal values return early, so rebinding the same text neither marks the document
                // dirty nor fires ValueChanged.
                if (this.Value != value)
                {
                    ParameterValueUtil.SetParameterValue(parameter, value, false);

                    MakeDirty();
                    RaisePropertyChanged("Value");
                }
            }
        }

        #endregion

        #region Events

        /// <summary>
        /// The event raised if the value has been changed.
        /// </summary>
        public event EventHandler ValueChanged;

        #endregion

        #region Public Methods

        /// <summary>
        /// Hides the parameter if it has no value, or unhides it.
        /// </summary>
        public void Hide(bool unhide)
        {
            // Unhiding is unconditional. Hiding happens only when the current value is null, empty
            // or whitespace.
            if (unhide == true)
            {
                this.Hidden = false;
                return;
            }

            if (string.IsNullOrWhiteSpace(this.Value) == true)
            {
                this.Hidden = true;
                return;
            }

            this.Hidden = false;
        }

        /// <summary>
        /// Makes the document dirty.
        /// </summary>
        public void MakeDirty()
        {
            if (this.wpsDocActions != null)
            {
                this.wpsDocActions.MakeDirty();
            }
        }

        /// <summary>
        /// Determines if the type of this Parameter is equal with the type in parameter.
        /// </summary>
        /// <param name="parameterType">The type to compare with</param>
        /// <returns>True if the type of this Parameter equals parameterType, false otherwise</returns>
        public bool TypeEquals(string parameterType)
        {
            return this.parameter.TypeEquals(parameterType);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Gets the native first value of the parameter.
        /// </summary>
        /// <param name="values">The array to check</param>
        /// <returns>The first value or null if there is no value</returns>
        private object GetParameterNativeFirstValue(List<object> values)
        {
            if (values.Count > 0)
            {
                return values[0];
            }

            return null;
        }

        private void InitComponents()
        {
            this.ComboBoxValuePresents = new ObservableCollection<string>();
            this.parameter.Metadata.ValuePresents.ForEach(e =>
            {
                // Presets are localized once at construction; a later language change is not
                // reflected in these lists.
                this.ComboBoxValuePresents.Add(DocumentLocalizer.Instance.Localize(e.ToString()));
            });

            this.ComboBoxUnitPresents = new ObservableCollection<string>();
            this.parameter.Metadata.UnitPresents.ForEach(e =>
            {
                this.ComboBoxUnitPresents.Add(DocumentLocalizer.Instance.Localize(e.ToString()));
            });
        }

        private void RaiseValueChanged()
        {
            if (ValueChanged != null)
            {
                ValueChanged(this, EventArgs.Empty);
            }
        }

        private void RegisterEventHandler()
        {
            // Changes made in the domain from outside still mark the document dirty and refresh
            // the displayed value.
            this.parameter.ValueExternallyChanged += (s, e) =>
            {
                this.MakeDirty();
                RaisePropertyChanged("Value");
            };

            // ValueChanged is tied to the "Value" notification, so every path that raises it also
            // fires ValueChanged: Value, NativeFirstValue and external changes.
            this.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == "Value")
                {
                    RaiseValueChanged();
                }
            };
        }

        /// <summary>
        /// Sets the native first value of the parameter.
        /// </summary>
        /// <param name="value">The value to set</param>
        /// <param name="values">The array to check</param>
        private void SetParameterNativeFirstValue(object value, List<object> values)
        {
            if (values.Count == 0)
            {
                values.Add(value);
                return;
            }

            values[0] = value;
        }

        #endregion
    }
}
