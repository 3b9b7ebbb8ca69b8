/*
 * Represents one weld layer as parameters, parameter groups and an optional welding process. Only
 * WeldingProcess reports changes through RaisePropertyChanged, and HeatInputSourceChanged fires
 * only when RaiseHeatInputSourceChanged is called, since no setter here raises it.
 */
using System;
using System.Collections.Generic;
using WPSCommon.Util;

namespace WPSMaker.Domain
{
    [Serializable]
    public class Layer : ViewModelBase
    {

        public event EventHandler HeatInputSourceChanged;


        private List<ParameterGroup> _parameterGroups;
        public List<ParameterGroup> ParameterGroups
        {
            get { return _parameterGroups; }
            set
            {
                if (_parameterGroups != value)
                {
                    _parameterGroups = value;
                }
            }
        }

        private List<Parameter> _parameters;
        public List<Parameter> Parameters
        {
            get
            {
                return _parameters;
            }
            set
            {
                if (_parameters != value)
                {
                    _parameters = value;
                }
            }
        }

        private WeldingProcess _weldingProcess;
        public WeldingProcess WeldingProcess
        {
            get { return _weldingProcess; }
            set
            {
                if (_weldingProcess != value)
                {
                    _weldingProcess = value;
                    RaisePropertyChanged("WeldingProcess");
                }
            }
        }



        public Layer()
        {
            _parameters = new List<Parameter>();
            _parameterGroups = new List<ParameterGroup>();
        }

        /// <summary>
        /// Chains to this() first so both lists exist before items are appended; toCopy must not be
        /// null, and the copy holds new Parameter, ParameterGroup and WeldingProcess objects built
        /// by their copy constructors.
        /// </summary>
        public Layer(Layer toCopy) : this()
        {
            foreach (Parameter parameter in toCopy.Parameters)
            {
                this.Parameters.Add(new Parameter(parameter));
            }
            foreach (ParameterGroup parameterGroup in toCopy.ParameterGroups)
            {
                this.ParameterGroups.Add(new ParameterGroup(parameterGroup));
            }
            // A null process stays null in the copy, since the parameterless constructor never
            // creates one.
            if(toCopy.WeldingProcess != null)
                this.WeldingProcess = new WeldingProcess(toCopy.WeldingProcess);
        }




        public void RaiseHeatInputSourceChanged()
        {
            // Reading the event into a local keeps a handler removed between the null check and
            // the call from becoming a null invocation.
            EventHandler handler = HeatInputSourceChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

    }
}
