using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using WPSMaker.Util;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// View model of a tree node and, recursively, of its children. A property change of any node
    /// below is raised again on its father with the changed node as sender, so a handler on the
    /// root sees every node.
    /// </summary>
    public class TreeNodeVM<T> : INotifyPropertyChanged
    {
        private List<TreeNodeVM<T>> children;
        private bool isSelected;

        public TreeNodeVM(TreeNode<T> treeData)
        {
            TreeData = treeData;
            children = new List<TreeNodeVM<T>>();
            foreach (TreeNode<T> child in treeData.Children)
            {
                var childVM = new TreeNodeVM<T>(child);
                childVM.PropertyChanged += (s, e) => RaisePropertyChanged(s, e);
                children.Add(childVM);
            }
            FilteredChildren = new ObservableCollection<TreeNodeVM<T>>(children);
            FilteredMatchingItems = new ObservableCollection<T>(treeData.MatchingItems);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The children left by the last filter.
        /// </summary>
        public ObservableCollection<TreeNodeVM<T>> FilteredChildren { get; private set; }

        /// <summary>
        /// The items left by the last filter.
        /// </summary>
        public ObservableCollection<T> FilteredMatchingItems { get; private set; }

        public bool IsSelected
        {
            get { return isSelected; }
            set
            {
                if (isSelected != value)
                {
                    isSelected = value;
                    RaisePropertyChanged(this, new PropertyChangedEventArgs("IsSelected"));
                }
            }
        }

        public TreeNode<T> TreeData { get; private set; }

        /// <summary>
        /// Keeps the items that match itemPredicate and the children that stay. A node stays if it
        /// matches nodePredicate, keeps an item or keeps a child. Returns whether this node stays.
        /// </summary>
        public bool Filter(Predicate<TreeNode<T>> nodePredicate, Predicate<T> itemPredicate)
        {
            FilteredMatchingItems.Clear();
            foreach (T item in TreeData.MatchingItems.Where(i => itemPredicate(i)))
            {
                FilteredMatchingItems.Add(item);
            }

            FilteredChildren.Clear();
            foreach (TreeNodeVM<T> child in children)
            {
                if (child.Filter(nodePredicate, itemPredicate))
                {
                    FilteredChildren.Add(child);
                }
            }

            return nodePredicate(TreeData) || FilteredMatchingItems.Count > 0 || FilteredChildren.Count > 0;
        }

        private void RaisePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(sender, e);
            }
        }
    }
}
