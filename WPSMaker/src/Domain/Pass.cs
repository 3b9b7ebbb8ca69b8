/*
 * Holds the parameter values of a single pass in a list that starts empty; assigning Parameters
 * stores the given list itself, null included, with no copy or change notification.
 */
using System;
using System.Collections.Generic;

namespace WPSMaker.Domain
{
    [Serializable]
    public class Pass
    {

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




        public Pass()
        {
            _parameters = new List<Parameter>();
        }

    }
}
