/*
 * Lets the user build the text for a base metal parameter by picking from a group tree and a metal
 * list. The constructor takes metals and groups from BaseMetalManager and flattens them into join
 * rows. TreeGenerator builds a two-level tree from those rows, which is then converted to
 * TreeNode<BaseMetal> and wrapped as BaseMetalsHierarchy. Picking a tree node or a list metal
 * rewrites ResultText, and the Use flags, stored in the document's settings, decide which metal
 * parts appear. FilterText drives FilterCmd, and TerminateCmd copies ResultText into the
 * parameter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSMaker.View.Dialogs;

namespace WPSMaker.View.ViewModel
{
    class BaseMetalDialogVM : PropertyChangedBase
    {
        /// <summary>
        /// baseMetalDialog is used only to move the data grid back to its first row when a tree
        /// node is chosen.
        /// </summary>
        BaseMetalDialog baseMetalDialog;
        /// <summary>
        /// Supplies the starting text, holds the document settings behind the Use flags, and
        /// receives the final text from TerminateCmd.
        /// </summary>
        ParameterVM metalParameterVM;

        public BaseMetalDialogVM(BaseMetalDialog baseMetalDialog, ParameterVM metalParameterVM)
        {
            this.baseMetalDialog = baseMetalDialog;
            this.metalParameterVM = metalParameterVM;
            FillBaseMetalHierachy(WPSMaker.Util.BaseMetalManager.Instance.BaseMetals, WPSMaker.Util.BaseMetalManager.Instance.BaseMetalGroups);
            // ResultText starts as the parameter's current value, so confirming without picking
            // anything writes the same text back.
            ResultText = metalParameterVM.Value;
        }

        /// <summary>
        /// Flattens metals and groups into rows: one per metal, plus one placeholder for each group
        /// or subgroup that no metal refers to, so empty groups still become tree nodes. Rows come
        /// out with metals first in input order, then empty top groups, then empty subgroups.
        /// </summary>
        private IEnumerable<BaseMetalGroupJoinElement> JoinBaseMetalsAndGroups(IEnumerable<BaseMetal> baseMetals, IEnumerable<BaseMetalGroup> baseMetalGroups)
        {
            List<BaseMetalGroupJoinElement> joinedList = new List<BaseMetalGroupJoinElement>();

            foreach (BaseMetal metal in baseMetals)
            {
                BaseMetalGroupJoinElement joinElement = new BaseMetalGroupJoinElement() { BaseMetal = metal };
                // A metal in a top-level group gets only BaseMetalGroup. A metal in a subgroup is
                // filed under the father, with its own group kept as SubBaseMetalGroup, which
                // gives the two tree levels.
                if (metal.BaseMetalGroup.FatherGroup == null)
                {
                    joinElement.BaseMetalGroup = metal.BaseMetalGroup;
                }
                else
                {
                    joinElement.BaseMetalGroup = metal.BaseMetalGroup.FatherGroup;
                    joinElement.SubBaseMetalGroup = metal.BaseMetalGroup;
                }
                joinedList.Add(joinElement);
            }

            // Concatenates every top group's SubGroups into one list. Aggregate has no seed, so
            // baseMetalGroups must hold at least one group. Example: groups with subgroups [1.1,
            // 1.2] and [2.1] give [1.1, 1.2, 2.1].
            List<BaseMetalGroup> allGroups = baseMetalGroups.Select(e => e.SubGroups).Aggregate((aggregatedList, next) => aggregatedList.Concat(next).ToList());
            List<BaseMetalGroup> subGroupsWithBaseMetal = joinedList.Where(e => e.SubBaseMetalGroup != null).Select(e => e.SubBaseMetalGroup).ToList();
            // Except yields each subgroup once and is lazy, so it is evaluated again in the second
            // loop below. It reads only the two lists above, so the rows added in the first loop
            // do not change it.
            IEnumerable<BaseMetalGroup> subGroupsWithoutBaseMetal = allGroups.Except(subGroupsWithBaseMetal);
            // A top group gets a placeholder only if no row already names it and it is not the
            // father of an empty subgroup, because that subgroup's placeholder already carries it
            // as BaseMetalGroup. Example: group 3 with no metals and one empty subgroup 3.1 yields
            // only the 3.1 row. Except reads its second sequences fully before yielding, so the
            // Add calls in the loop do not disturb this enumeration.
            IEnumerable<BaseMetalGroup> groupsWithoutBaseMetal = baseMetalGroups.Except(joinedList.Select(e => e.BaseMetalGroup)).Except(subGroupsWithoutBaseMetal.Select(e => e.FatherGroup));

            foreach (BaseMetalGroup group in groupsWithoutBaseMetal)
            {
                joinedList.Add(new BaseMetalGroupJoinElement() { BaseMetalGroup = group });
            }
            foreach (BaseMetalGroup group in subGroupsWithoutBaseMetal)
            {
                // Placeholders carry no BaseMetal. ConvertToBaseMetalTree later drops those nulls
                // from MatchingItems, leaving group nodes with no list entries.
                joinedList.Add(new BaseMetalGroupJoinElement() { SubBaseMetalGroup = group, BaseMetalGroup = group.FatherGroup });
            }

            Comparison<BaseMetalGroupJoinElement> comparison = (BaseMetalGroupJoinElement e1, BaseMetalGroupJoinElement e2) =>
            {
                if (e1.BaseMetalGroup.GroupID == e2.BaseMetalGroup.GroupID)
                {
                    return e1.BaseMetalGroup.GroupID.CompareTo(e2.BaseMetalGroup.GroupID);
                }
                else if (e1.SubBaseMetalGroup == null && e2.SubBaseMetalGroup != null)
                {
                    return -1;
                }
                else if (e2.SubBaseMetalGroup == null && e1.SubBaseMetalGroup != null)
                {
                    return 1;
                }
                else
                {
                    return e1.SubBaseMetalGroup.GroupID.CompareTo(e2.SubBaseMetalGroup.GroupID);
                }
            };

            return joinedList;
        }

        /// <summary>
        /// Recursively copies a generated tree into TreeNode&lt;BaseMetal&gt;. Children are rebuilt
        /// first and each is linked to its new father, and names, description and search text are
        /// kept.
        /// </summary>
        TreeNode<BaseMetal> ConvertToBaseMetalTree(TreeNode<BaseMetalGroupJoinElement> node)
        {
            TreeNode<BaseMetal> result = new TreeNode<BaseMetal>();
            foreach (TreeNode<BaseMetalGroupJoinElement> child in node.Children)
            {
                TreeNode<BaseMetal> childTansformed = ConvertToBaseMetalTree(child);
                childTansformed.Father = result;
                result.Children.Add(childTansformed);
            }
            // The projection is lazy and runs again on each enumeration. Rows with a null
            // BaseMetal, that is the empty-group placeholders, are filtered out.
            result.MatchingItems = node.MatchingItems.Select(p=>p.BaseMetal).Where(g => g != null);

            result.NodeName = node.NodeName;
            result.ResultName = node.ResultName;
            result.Description = node.Description;
            result.SearchText = node.SearchText;

            return result;
        }

        /// <summary>
        /// Describes the tree as two levels: it groups first on the top group's GroupID and then on
        /// the subgroup's FullGroupID. It generates the tree from the joined rows, converts it and
        /// wraps it for the view.
        /// </summary>
        private void FillBaseMetalHierachy(IEnumerable<BaseMetal> baseMetals, IEnumerable<BaseMetalGroup> baseMetalGroups)
        {
            TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>[] treeLevels = new TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>[]
            {
                new TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>()
                {
                    // ResultName is the localized "MaterialGroup" label plus FullGroupID and
                    // becomes ResultText when the node is picked. The top level searches on the
                    // bare FullGroupID, while the sub level's search text also contains the label.
                    PropertyName = "BaseMetalGroup.GroupID",
                    DescriptionGenerator = (BaseMetalGroupJoinElement e) => e.BaseMetalGroup.Description,
                    ResultNameGenerator = (BaseMetalGroupJoinElement e) => LocalizationManager.Instance.Localize("MaterialGroup") + " " + e.BaseMetalGroup.FullGroupID ,
                    SearchTextGenerator = (BaseMetalGroupJoinElement e)=> e.BaseMetalGroup.FullGroupID
                },
                new TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>()
                {
                    PropertyName = "SubBaseMetalGroup.FullGroupID",
                    DescriptionGenerator = (BaseMetalGroupJoinElement e) => e.SubBaseMetalGroup.Description,
                    ResultNameGenerator = (BaseMetalGroupJoinElement e) => LocalizationManager.Instance.Localize("MaterialGroup") + " " + e.SubBaseMetalGroup.FullGroupID ,
                    SearchTextGenerator = (BaseMetalGroupJoinElement e) => LocalizationManager.Instance.Localize("MaterialGroup") + " " + e.SubBaseMetalGroup.FullGroupID
                }
            };

            TreeNode<BaseMetalGroupJoinElement> hierarchy = TreeGenerator.GenerateTree<BaseMetalGroupJoinElement>(JoinBaseMetalsAndGroups(baseMetals, baseMetalGroups), treeLevels, true);


            BaseMetalsHierarchy = new TreeNodeVM<BaseMetal>(ConvertToBaseMetalTree(hierarchy));
            BaseMetalsHierarchy.PropertyChanged += BaseMetalsHierarchy_PropertyChanged;
        }

        /// <summary>
        /// Reacts only when IsSelected turns true, so a deselect keeps the previous
        /// SelectedItemHierarchy. The sender must be a TreeNodeVM&lt;BaseMetal&gt;, or the cast
        /// throws.
        /// </summary>
        private void BaseMetalsHierarchy_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            TreeNodeVM<BaseMetal> item = (TreeNodeVM<BaseMetal>)sender;
            if (e.PropertyName == "IsSelected" && item.IsSelected)
            {
                SelectedItemHierarchy = item;
            }
        }

        private ICommand filterCmd;
        public ICommand FilterCmd //public property for button
        {
            get
            {
                if (filterCmd == null)
                {
                    // Created once on first access and reused afterwards; FilterText's setter runs
                    // it on every change.
                    filterCmd = new RelayCommand<string>((string filterString) =>
                    {
                        // Splitting on single spaces yields empty terms for repeated spaces.
                        // Contains("") is true, so those terms match everything, and an empty
                        // filter string leaves all items visible.
                        string[] searchItems = filterString.Split(' ');

                        // A tree node passes when its SearchText contains every term, ignoring
                        // case, and nodes with null SearchText always pass. Example: "ab 12"
                        // matches "AB-12" but not "AB-13".
                        Predicate<TreeNode<BaseMetal>> baseMetalHierarchyFilter = (TreeNode<BaseMetal> n) =>
                        {
                            bool result = true;
                            foreach (string searchItem in searchItems)
                            {
                                if(n.SearchText != null)
                                {
                                    result &= n.SearchText.ToLower().Contains(searchItem.ToLower());
                                }
                            }
                            return result;
                        };
                        // A list metal passes only when its BaseMetalIdentifier contains every
                        // term, ignoring case.
                        Predicate<BaseMetal> listFilter = (BaseMetal n) =>
                        {
                            bool result = true;
                            foreach (string searchItem in searchItems)
                            {
                                result &= n.BaseMetalIdentifier.ToLower().Contains(searchItem.ToLower());
                            }
                            return result;
                        };

                        BaseMetalsHierarchy.Filter(baseMetalHierarchyFilter, listFilter);
                    });
                }

                return filterCmd;
            }

        }

        private RelayCommand<object> _deleteFilterCmd;
        public ICommand DeleteFilterCmd
        {
            get
            {
                if (_deleteFilterCmd == null)
                    _deleteFilterCmd = new RelayCommand<object>((param) =>
                    {
                        FilterText = "";
                    });

                return _deleteFilterCmd;
            }
        }

        private RelayCommand<object> _terminateCmd;
        public ICommand TerminateCmd //public property for button
        {
            get
            {
                if (_terminateCmd == null)
                {
                    _terminateCmd = new RelayCommand<object>((object param) =>
                    {
                        // Writes the current result text into the parameter; no other code here
                        // changes the parameter's value.
                        metalParameterVM.Value = resultText;
                    });
                }

                return _terminateCmd;
            }
        }

        private string filterText;
        public string FilterText
        {
            get
            {
                return filterText;
            }
            set
            {
                if (filterText != value)
                {
                    filterText = value;
                    // The filter runs before the change notification, once for each distinct
                    // value, so typing filters as the user goes.
                    FilterCmd.Execute(filterText);
                    OnPropertyChanged("FilterText");
                }
            }
        }

        private string resultText;
        public string ResultText
        {
            get
            {
                return resultText;
            }
            set
            {
                if (resultText != value)
                {
                    resultText = value;
                    OnPropertyChanged("ResultText");
                }
            }
        }

        public bool UseGroup
        {
            get
            {
                // The four Use flags live in the document's settings rather than in this view
                // model, so the chosen format stays with the document.
                return (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseGroup);
            }
            set
            {
                if (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseGroup != value)
                {
                    metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseGroup = value;
                    // Changing a flag rebuilds ResultText only when a list metal is selected. If
                    // only a tree node was chosen, the group text stays as it is.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseGroup");
                }
            }
        }

        public bool UseReference
        {
            get
            {
                return (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseReference);
            }

            set
            {
                if (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseReference != value)
                {
                    metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseReference = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseReference");
                }
            }
        }

        public bool UseName
        {
            get
            {
                return (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseName);
            }
            set
            {
                if (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseName != value)
                {
                    metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseName = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseName");
                }
            }
        }

        public bool UseNumber
        {
            get
            {
                return (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseNumber);
            }
            set
            {
                if (metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseNumber != value)
                {
                    metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.BaseMetalDialog.UseNumber = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseNumber");
                }
            }
        }

        public string FilterLabel
        {
            get 
            {
                return LocalizationManager.Instance.Localize("Filter");
            }
        }

        TreeNodeVM<BaseMetal> _baseMetalsHierachy;
        public TreeNodeVM<BaseMetal> BaseMetalsHierarchy
        {
            get { return _baseMetalsHierachy; }
            set
            {
                if (_baseMetalsHierachy != value)
                {
                    _baseMetalsHierachy = value;
                    OnPropertyChanged("BaseMetalsHierarchy");
                }
            }
        }

        TreeNodeVM<BaseMetal> _selectedItemHierarchy;
        public TreeNodeVM<BaseMetal> SelectedItemHierarchy
        {
            get { return _selectedItemHierarchy; }
            set
            {
                if (_selectedItemHierarchy != value)
                {
                    _selectedItemHierarchy = value;
                    // Tree selection sets ResultText to the node's ResultName and then moves the
                    // grid to its first row. The value must not be null, since TreeData is read
                    // from it.
                    ResultText = value.TreeData.ResultName;
                    OnPropertyChanged("SelectedItemHierarchy");
                    baseMetalDialog.DGrid.SelectedIndex = 0;
                    
                }
            }
        }

        BaseMetal _selectedItemList;
        public BaseMetal SelectedItemListView
        {
            get { return _selectedItemList; }
            set
            {
                if (_selectedItemList != value)
                {
                    _selectedItemList = value;
                    // A null list selection leaves ResultText as it was rather than clearing it.
                    if (value != null)
                    {
                        ResultText = CreateBaseMetalText(value);
                    }
                    OnPropertyChanged("SelectedItemListView");
                }
            }
        }

        /// <summary>
        /// Joins the enabled parts with single spaces in the fixed order group, reference, name,
        /// number, and first keeps a space from leading. Example: with UseGroup and UseNumber on,
        /// the result is FullGroupID + " " + Number. With no flag set, the result is "".
        /// </summary>
        string CreateBaseMetalText(BaseMetal metal)
        {
            if(metal == null)
            {
                return "";
            }
            StringBuilder result = new StringBuilder();
            bool first = true;
            if (UseGroup)
            {
                result.Append(metal.BaseMetalGroup.FullGroupID);
                first = false;
            }

            if (UseReference)
            {
                if (!first)
                {
                    result.Append(' ');
                }
                result.Append(metal.Reference);
                first = false;
            }

            if (UseName)
            {
                if (!first)
                {
                    result.Append(' ');
                }
                result.Append(metal.Name);
                first = false;
            }

            if (UseNumber)
            {
                if (!first)
                {
                    result.Append(' ');
                }
                result.Append(metal.Number);
                first = false;
            }

            return result.ToString();
        }

        /// <summary>
        /// One row for TreeGenerator. BaseMetal is null for empty-group placeholders,
        /// BaseMetalGroup is the first tree level, and SubBaseMetalGroup is null for metals filed
        /// directly under a top group.
        /// </summary>
        private class BaseMetalGroupJoinElement
        {
            public BaseMetal BaseMetal { get; set; }
            public BaseMetalGroup BaseMetalGroup { get; set; }
            public BaseMetalGroup SubBaseMetalGroup { get; set; }
        }
    }
}
