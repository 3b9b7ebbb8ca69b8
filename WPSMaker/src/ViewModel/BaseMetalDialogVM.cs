/*
 * Backs a dialog in which the user picks a base metal from a tree of main groups and sub groups
 * and builds a text for a parameter from it. The constructor joins every metal with its groups,
 * has TreeGenerator build a two-level tree, converts it to a view-model tree and listens to the
 * root's PropertyChanged. Selecting a node selects its first visible metal, and that rebuilds
 * ResultText from the four Use flags, which live in the shared settings object. Typing in
 * FilterText re-filters the tree at once. TerminateCmd writes ResultText back to the parameter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Util;
using System.Text;
using System.ComponentModel;
using System.Collections;
using System.Windows;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// ViewModel for base metal dialog
    /// </summary>
    public class BaseMetalDialogVM : ViewModelBase
    {
        #region <===========================  V A R I A B L E S   ====================================>

        //collection representing the BaseMetals categorized hierarchically
        private TreeNodeVM<BaseMetal> _baseMetalsHierachy;

        /// <summary>
        /// Created on first access and kept, like the other commands of this class.
        /// </summary>
        private RelayCommand<object> _deleteFilterCmd; 

        //bottom list entry which is selected always only ONE Element
        private TreeNodeVM<BaseMetal> _selectedItemHierarchy = null;

        //selected item in the list view
        private BaseMetal _selectedItemList = null;

        private RelayCommand<object> _terminateCmd = null;        

        /// <summary>
        /// Holds the four Use flags; the flag properties read and write it directly rather than
        /// keeping copies here.
        /// </summary>
        private BaseMetalDialogSettings BaseMetalDialog;

        private RelayCommand<string> filterCmd = null;

        private string filterText;

        /// <summary>
        /// The parameter being edited: its Value seeds ResultText in the constructor and receives
        /// ResultText in TerminateCmd.
        /// </summary>
        private ParameterVM metalParameterVM;

        /// <summary>
        /// Backing field read directly by TerminateCmd, so the written value is whatever was last
        /// assigned through ResultText.
        /// </summary>
        private string resultText;

        #endregion < ======================  END VARIABLES  ========================================>

        #region <=============================  C T O R   ==========================================>
        /// <summary>
        /// Default Constructor, initialize everything
        /// </summary>
        public BaseMetalDialogVM(ParameterVM metalParameterVM,BaseMetalDialogSettings baseMetalDialogSettings) 
        {
            this.metalParameterVM = metalParameterVM;
            this.BaseMetalDialog = baseMetalDialogSettings;

            // Builds the tree before ResultText is set, so the dialog opens with the tree in place
            // and no metal selected.
            FillBaseMetalHierachy(BaseMetalManager.Instance.BaseMetals, BaseMetalManager.Instance.BaseMetalGroups);
            // Shows the parameter's existing text until a metal is selected, so confirming without
            // a choice writes the same value back.
            ResultText = metalParameterVM.Value;
        }

        #endregion < =======================  END CONSTRUCTOR  ======================================>
        
        public TreeNodeVM<BaseMetal> BaseMetalsHierarchy
        {
            get
            {
                return _baseMetalsHierachy;
            }
            set
            {
                // Reference comparison: only a new root object raises the change notification.
                if (_baseMetalsHierachy != value)
                {
                    _baseMetalsHierachy = value;
                    RaisePropertyChanged("BaseMetalsHierarchy");
                }
            }
        }

        public ICommand DeleteFilterCmd
        {
            get
            {
                if (_deleteFilterCmd == null)
                {
                    _deleteFilterCmd = new RelayCommand<object>((param) =>
                    {
                        // Goes through the property, not the field, so the filter re-runs;
                        // splitting an empty string gives one empty term, and every string
                        // contains the empty string, so every item matches again.
                        FilterText = "";
                    });
                }
                return _deleteFilterCmd;
            }
        }

        public ICommand FilterCmd
        {
            get
            {
                if (filterCmd == null)
                {
                    filterCmd = new RelayCommand<string>((filterString) =>
                    {
                        // Splits on single spaces only; "a  b" yields an empty middle term, which
                        // matches everything and so has no effect.
                        string[] searchItems = filterString.Split(' ');

                        // A node passes only if its search text contains every term, ignoring
                        // case; a node with null SearchText is never tested and always passes.
                        Predicate<TreeNode<BaseMetal>> clusterFilter = (n) =>
                        {
                            bool matched = true;
                            foreach (string item in searchItems)
                            {
                                if (n.SearchText != null)
                                {
                                    matched &= n.SearchText.ToLower().Contains(item.ToLower());
                                }
                            }

                            return matched;
                        };

                        // Example: "s235 jr" matches the identifier "S235JR" because both "s235"
                        // and "jr" occur in "s235jr".
                        Predicate<BaseMetal> itemFilter = (n) =>
                        {
                            bool matched = true;
                            foreach (string searchItem in searchItems)
                            {
                                matched &= n.BaseMetalIdentifier.ToLower().Contains(searchItem.ToLower());
                            }

                            return matched;
                        };

                        // Hands both predicates to the root, which applies them to the tree.
                        BaseMetalsHierarchy.Filter(clusterFilter, itemFilter);
                    });
                }
                return filterCmd;
            }
        }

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
                    // The filter runs before the change notification, so listeners see the new
                    // text only after the tree has been filtered.
                    FilterCmd.Execute(filterText);
                    RaisePropertyChanged("FilterText");
                }
            }
        }

        /// <summary>
        /// The four Use flags share one pattern: store the value in the settings object, rebuild
        /// ResultText if a metal is selected, then notify.
        /// </summary>
        public bool UseGroup
        {
            get
            {
                return BaseMetalDialog.UseGroup;
            }
            set
            {
                if (BaseMetalDialog.UseGroup != value)
                {
                    BaseMetalDialog.UseGroup = value;
                    // With no metal selected ResultText keeps its current text, such as the
                    // parameter's starting value.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseGroup");
                }
            }
        }

        public bool UseName
        {
            get
            {
                return BaseMetalDialog.UseName;
            }
            set
            {
                if (BaseMetalDialog.UseName != value)
                {
                    BaseMetalDialog.UseName = value;
                    // Same rebuild rule as for UseGroup.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseName");
                }
            }
        }

        public bool UseNumber
        {
            get
            {
                return BaseMetalDialog.UseNumber;
            }
            set
            {
                if (BaseMetalDialog.UseNumber != value)
                {
                    BaseMetalDialog.UseNumber = value;
                    // Same rebuild rule as for UseGroup.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseNumber");
                }
            }
        }

        public bool UseReference
        {
            get
            {
                return BaseMetalDialog.UseReference;
            }
            set
            {
                if (BaseMetalDialog.UseReference != value)
                {
                    BaseMetalDialog.UseReference = value;
                    // Same rebuild rule as for UseGroup.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateBaseMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseReference");
                }
            }
        }

        public String ResultText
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
                    RaisePropertyChanged("ResultText");
                }
            }
        }

        public TreeNodeVM<BaseMetal> SelectedItemHierarchy
        {
            get
            {
                return _selectedItemHierarchy;
            }
            set
            {
                if (_selectedItemHierarchy != value)
                {
                    _selectedItemHierarchy = value;
                    RaisePropertyChanged("SelectedItemHierarchy");

                    // Uses the filtered items, so the metal picked is the first one still visible;
                    // a node with none leaves the previous metal selected.
                    if (_selectedItemHierarchy.FilteredMatchingItems.Count > 0)
                    {
                        SelectedItemListView = _selectedItemHierarchy.FilteredMatchingItems.First();
                    }
                }
            }
        }

        // Selected Entry in UI
        public BaseMetal SelectedItemListView
        {
            get
            {
                return _selectedItemList;
            }
            set
            {
                if (_selectedItemList != value)
                {
                    _selectedItemList = value;
                    // Clearing the selection leaves ResultText as it was instead of emptying it.
                    if (value != null)
                    {
                        ResultText = CreateBaseMetalText(value);
                    }
                    RaisePropertyChanged("SelectedItemListView");
                }
            }
        }

        public ICommand TerminateCmd
        {
            get
            {
                if (_terminateCmd == null)
                {
                    _terminateCmd = new RelayCommand<object>((param) =>
                    {
                        // Writes no matter whether a metal was ever selected.
                        metalParameterVM.Value = resultText;
                    });
                }
                return _terminateCmd;
            }
        }

        private void BaseMetalsHierarchy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var node = (TreeNodeVM<BaseMetal>)sender;
            // Reacts only when a node becomes selected; deselection is ignored, so the last
            // selected node stays current.
            if (e.PropertyName == "IsSelected" && node.IsSelected)
            {
                SelectedItemHierarchy = node;
            }
        }
        
        /// <summary>
        /// Converts depth first: each child is converted before the parent's own data is copied,
        /// and its Father is set to the new node.
        /// </summary>
        private TreeNode<BaseMetal> ConvertToBaseMetalTree(TreeNode<BaseMetalGroupJoinElement> node)
        {
            var baseMetalNode = new TreeNode<BaseMetal>();

            foreach (var child in node.Children)
            {
                var convertedChild = ConvertToBaseMetalTree(child);
                convertedChild.Father = baseMetalNode;
                baseMetalNode.Children.Add(convertedChild);
            }

            // Join elements added only to keep a group visible carry no metal, so they are dropped
            // here and the group node stays with no items.
            baseMetalNode.MatchingItems = node.MatchingItems.Select(p => p.BaseMetal).Where(g => g != null);
            baseMetalNode.NodeName = node.NodeName;
            baseMetalNode.ResultName = node.ResultName;
            baseMetalNode.Description = node.Description;
            baseMetalNode.SearchText = node.SearchText;

            return baseMetalNode;
        }

        /// <summary>
        /// Parts appear in a fixed order (group, reference, name, number), joined by single spaces;
        /// noContent keeps a space out of the front. Example: only UseGroup and UseName set gives
        /// "&lt;FullGroupID&gt; &lt;Name&gt;"; with no flags set the result is "".
        /// </summary>
        private String CreateBaseMetalText(BaseMetal metal)
        {
            if (metal == null) return "";
            StringBuilder text = new StringBuilder();
            bool noContent = true;
            if (UseGroup)
            {
                text.Append(metal.BaseMetalGroup.FullGroupID);
                noContent = false;
            }

            if (UseReference)
            {
                if (!noContent)
                {
                    text.Append(' ');
                } 
                text.Append(metal.Reference);
                noContent = false;
            }

            if (UseName)
            {
                if (!noContent)
                {
                    text.Append(' ');
                } 
                text.Append(metal.Name);
                noContent = false;
            }

            if (UseNumber)
            {
                if (!noContent)
                {
                    text.Append(' ');
                } 
                text.Append(metal.Number);
                noContent = false;
            }

            return text.ToString();
        }

        private void FillBaseMetalHierachy(IEnumerable<BaseMetal> baseMetals, IEnumerable<BaseMetalGroup> baseMetalGroups)
        {
            // The first level keys on the main group's GroupID and searches its bare full ID; the
            // second keys on the sub group's FullGroupID and prefixes the localized
            // "MaterialGroup" label to its search text.
            TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>[] joinLevels =
             {
                new TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>
                {
                    PropertyName = "BaseMetalGroup.GroupID",
                    DescriptionGenerator = (e) => e.BaseMetalGroup.Description,
                    ResultNameGenerator = (e) => DocumentLocalizer.Instance.Localize("MaterialGroup") + " " + e.BaseMetalGroup.FullGroupID,
                    SearchTextGenerator = (e) => e.BaseMetalGroup.FullGroupID
                },

                new TreeGenerator.TreeLevel<BaseMetalGroupJoinElement>
                {
                    PropertyName = "SubBaseMetalGroup.FullGroupID",
                    DescriptionGenerator = (e) => e.SubBaseMetalGroup.Description,
                    ResultNameGenerator = (e) => DocumentLocalizer.Instance.Localize("MaterialGroup") + " " + e.SubBaseMetalGroup.FullGroupID,
                    SearchTextGenerator = (e) => DocumentLocalizer.Instance.Localize("MaterialGroup") + " " + e.SubBaseMetalGroup.FullGroupID
                }
            };

            var generatedTreeRoot = TreeGenerator.GenerateTree(JoinBaseMetalsAndGroups(baseMetals, baseMetalGroups), joinLevels, true);

            // The handler is attached after the root is assigned, to the root object only.
            BaseMetalsHierarchy = new TreeNodeVM<BaseMetal>(this.ConvertToBaseMetalTree(generatedTreeRoot));
            BaseMetalsHierarchy.PropertyChanged += BaseMetalsHierarchy_PropertyChanged;
        }

        /// <summary>
        /// One row for the tree builder: a metal with its main group and optional sub group; rows
        /// added only to keep a group visible have no metal.
        /// </summary>
        private class BaseMetalGroupJoinElement
        {
            public BaseMetal BaseMetal { get; set; }

            public BaseMetalGroup BaseMetalGroup { get; set; }

            public BaseMetalGroup SubBaseMetalGroup { get; set; }
        }

        /// <summary>
        /// Handles only two group levels: a metal's group is the main group if it has no father,
        /// otherwise it becomes the sub group and its father the main group.
        /// </summary>
        private IEnumerable<BaseMetalGroupJoinElement> JoinBaseMetalsAndGroups(IEnumerable<BaseMetal> baseMetals, IEnumerable<BaseMetalGroup> baseMetalGroups)
        {
            List<BaseMetalGroupJoinElement> finalJoinBaseMetalsAndGroups = new List<BaseMetalGroupJoinElement>();

            foreach (var metal in baseMetals)
            {
                BaseMetalGroupJoinElement joinElement = new BaseMetalGroupJoinElement { BaseMetal = metal };

                if (metal.BaseMetalGroup.FatherGroup == null)
                {
                    joinElement.BaseMetalGroup = metal.BaseMetalGroup;
                } 
                else
                {
                    joinElement.BaseMetalGroup = metal.BaseMetalGroup.FatherGroup;
                    joinElement.SubBaseMetalGroup = metal.BaseMetalGroup;
                }

                finalJoinBaseMetalsAndGroups.Add(joinElement);
            }

            // Flattens the SubGroups of every given group into one list.
            var allSubGroups = baseMetalGroups.Select(e => e.SubGroups).Aggregate(new List<BaseMetalGroup>(), (aggregatedList, next) => { aggregatedList.AddRange(next); return aggregatedList; });

            var assignedSubGroups = finalJoinBaseMetalsAndGroups.Where(e => e.SubBaseMetalGroup != null).Select(e => e.SubBaseMetalGroup);

            // Except compares with the groups' default equality and also drops duplicates.
            var unassignedSubGroups = allSubGroups.Except(assignedSubGroups);

            // Adds an empty row for each group that no metal references, unless it is the father
            // of an unused sub group. Example: group A with no metals whose sub group A1 has none
            // either is skipped here, and the next loop adds A through A1's row.
            foreach (var unassigned in baseMetalGroups.Except(finalJoinBaseMetalsAndGroups.Select(e => e.BaseMetalGroup)).Except(unassignedSubGroups.Select(e => e.FatherGroup)))
            {
                finalJoinBaseMetalsAndGroups.Add(new BaseMetalGroupJoinElement { BaseMetalGroup = unassigned });   
            }

            // unassignedSubGroups is a deferred query and runs again here; the rows just added
            // have no sub group, so the result does not change.
            foreach (var unassignedSubGroup in unassignedSubGroups)
            {
                finalJoinBaseMetalsAndGroups.Add(new BaseMetalGroupJoinElement { SubBaseMetalGroup = unassignedSubGroup, BaseMetalGroup = unassignedSubGroup.FatherGroup });
            }

            return finalJoinBaseMetalsAndGroups;
        }

    }
}
