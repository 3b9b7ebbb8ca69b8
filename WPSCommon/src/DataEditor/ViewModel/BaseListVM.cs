/*
 * Holds an editable table of rows for the data grid: the rows as plain objects, the selected index
 * and a dirty flag. The constructor subscribes to every row that enters the list, so an edit to
 * any loaded, blank or inserted row sets IsDirty. Subclasses decide how a new row is made in
 * AddRow and how rows become string cells in Save.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using WPSCommon.Util;
using WPSCommon.Util.Localization;

namespace WPSCommon.DataEditor.ViewModel
{
    public abstract class BaseListVM : ViewModelBase
    {

        int _selectedIndex;

        public bool IsDirty { get; set; }

        public ObservableCollection<object> List { get; set; }

        public int SelectedIndex
        {
            get { return _selectedIndex; }
            set { SetProperty(ref _selectedIndex, value, "SelectedIndex"); }
        }

        public BaseListVM()
        {
            List = new ObservableCollection<object>();
            // Every row, loaded, blank or added, marks the table changed when edited.
            List.CollectionChanged += (s, e) =>
            {
                // Clear raises a Reset with no NewItems, so clearing passes through here without
                // touching IsDirty.
                if (e.NewItems == null)
                    return;
                // The typed foreach casts each item, so adding an object that does not implement
                // INotifyPropertyChanged throws InvalidCastException here.
                foreach (INotifyPropertyChanged row in e.NewItems)
                {
                    row.PropertyChanged += (r, p) => { IsDirty = true; };
                }
            };
        }

        public void ClearRows()
        {
            List.Clear();
        }

        public abstract void AddRow(int i);

        public void RemoveRow(int i)
        {
            // On an empty list nothing is removed, whatever the index.
            if (List.Count == 0)
            {
                return;
            }

            // An out-of-range index removes the last row instead: with 3 rows, RemoveRow(5) or
            // RemoveRow(-1) removes index 2.
            if (i >= List.Count || i < 0)
            {
                i = List.Count - 1;
            }

            List.RemoveAt(i);
        }

        public abstract System.Collections.Generic.List<System.Collections.Generic.List<string>> Save();


    }
}
