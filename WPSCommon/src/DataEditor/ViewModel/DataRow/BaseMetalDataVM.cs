/*
 * One editable row of the base metal table: two string cells that start as empty strings and whose
 * setters go through SetProperty, so edits can reach the grid and the owning list.
 */
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class BaseMetalDataVM : ViewModelBase
    {
        private string group = "";
        private string typeOfBaseMetal = "";

        public BaseMetalDataVM()
        {
        }

        public string Group
        {
            get { return group; }
            set { SetProperty(ref group, value); }
        }

        public string TypeOfBaseMetal
        {
            get { return typeOfBaseMetal; }
            set { SetProperty(ref typeOfBaseMetal, value); }
        }
    }
}
