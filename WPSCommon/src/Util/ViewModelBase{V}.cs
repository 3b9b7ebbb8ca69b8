using System.Runtime.CompilerServices;

namespace WPSCommon.Util
{
    public abstract class ViewModelBase<V> : ViewModelBase
        where V : class
    {
        private V model;

        public ViewModelBase ( V model )
        {
            this.model = model;
        }

        /**
         * Checks wether another model is the same as the this one
         * 
         */

        public bool EqualsModel ( V otherModel )
        {
            return ( this.model == otherModel );
        }
    }
}
