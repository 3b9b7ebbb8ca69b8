/*
 * Builds new rows with T's parameterless constructor and gives the grid add and remove commands.
 * Each command changes the list, moves the selection to the command parameter and marks the table
 * dirty.
 */
using WPSCommon.Util;
using System.Windows.Input;

namespace WPSCommon.DataEditor.ViewModel
{
    public abstract class BaseListVM<T> : BaseListVM where T : new()
    {

        private RelayCommand<int> _addRowCmd;
        private RelayCommand<int?> _removeRowCmd;

        public System.Windows.Input.ICommand AddRowCmd
        {
            get
            {
                return GetRelayCommand<int>(ref _addRowCmd, 
                    (param => {
                    AddRow(param);
                    // The selection takes the raw parameter, even when AddRow moved the insert
                    // position.
                    SelectedIndex = param;
                    IsDirty = true;
                }), null);
            }
        }

        public ICommand RemoveRowCmd
        {
            get
            {
                return GetRelayCommand<int?>(ref _removeRowCmd,
                    (param =>
                {
                    // The cast from int? throws if the command is executed with a null parameter.
                    RemoveRow((int)param);
                    SelectedIndex = (int)param;
                    IsDirty = true;
                }), null);
            }
        }

        public override void AddRow(int i)
        {
            // An out-of-range index inserts before the last row, not after it: with 3 rows,
            // AddRow(7) inserts at 2; with no rows i becomes -1 and then 0.
            if(i >=List.Count || i < 0)
            {
                i = List.Count - 1;
            }
            if(i < 0) {
                i = 0;
            }
            List.Insert(i, new T());
        }
    }
}
