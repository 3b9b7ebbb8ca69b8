/*
 * Runs a dialog for picking a gas and building the text written into a gas parameter. The
 * constructor narrows the gas groups and gases held by GasManager, joins each gas with its group,
 * and builds a two-level tree: group symbol, then manufacturer. Picking a tree node or a gas, or
 * toggling one of the Use flags, rebuilds ResultText. Typing in FilterText reruns the tree filter.
 * TerminateCmd writes ResultText back to the parameter it was given.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSMaker.View;

namespace WPSMaker.ViewModel
{
    public class GasDialogVM : ViewModelBase
    {
        /// <summary>
        /// Parameter being edited: its Value seeds ResultText in the constructor and receives
        /// ResultText when TerminateCmd runs.
        /// </summary>
        private ParameterVM gasParameterVM;
        /// <summary>
        /// Settings object supplied by the caller; the Use* properties read and write it directly,
        /// so flag changes persist on that shared instance.
        /// </summary>
        private GasDialogSettings GasDialog;
        private string resultText;
        private string filterText;
        private TreeNodeVM<Gas> _gasesHierachy;
        private TreeNodeVM<Gas> _selectedItemHierarchy;
        private Gas _selectedItemList;
        private RelayCommand<object> _terminateCmd;
        private RelayCommand<object> _deleteFilterCmd;
        /// <summary>
        /// Text shown as the current choice; it is set from the parameter, a tree node's ResultName
        /// or CreateGasText, and may also be edited through binding.
        /// </summary>
        public string ResultText
        {
            get { return resultText; }
            set
            {
                if (this.resultText != value)
                {
                    this.resultText = value;
                    RaisePropertyChanged("ResultText");
                }
            }
        }

        /// <summary>
        /// Each change runs FilterCmd on the new text before notifying the view, so the tree is
        /// filtered as the user types.
        /// </summary>
        public string FilterText
        {
            get { return filterText; }
            set
            {
                if (this.filterText != value)
                {
                    this.filterText = value;
                    FilterCmd.Execute(filterText);
                    RaisePropertyChanged("FilterText");
                }
            }
        }

        public TreeNodeVM<Gas> GasesHierarchy
        {
            get { return _gasesHierachy; }
            set
            {
                if (_gasesHierachy != value)
                {
                    _gasesHierachy = value;
                    RaisePropertyChanged("GasesHierarchy");
                }
            }
        }

        /// <summary>
        /// Selecting a node first shows the node's ResultName. If the node has filtered gases, the
        /// first one is then selected, and its CreateGasText output replaces that text.
        /// </summary>
        public TreeNodeVM<Gas> SelectedItemHierarchy
        {
            get { return _selectedItemHierarchy; }
            set
            {
                if (_selectedItemHierarchy != value)
                {
                    _selectedItemHierarchy = value;
                    ResultText = value.TreeData.ResultName;
                    RaisePropertyChanged("SelectedItemHierarchy");
                    if (_selectedItemHierarchy.FilteredMatchingItems.Count > 0)
                        SelectedItemListView = _selectedItemHierarchy.FilteredMatchingItems[0];
                }
            }
        }

        /// <summary>
        /// Gas chosen from the list for the selected node; setting it to null keeps the last
        /// ResultText.
        /// </summary>
        public Gas SelectedItemListView
        {
            get { return _selectedItemList; }
            set
            {
                if (_selectedItemList != value)
                {
                    _selectedItemList = value;
                    if(value!=null)
                        ResultText = CreateGasText(value);
                    RaisePropertyChanged("SelectedItemListView");
                }
            }
        }

        /// <summary>
        /// Created on first access and reused; it copies the field, including any text the user
        /// typed, into the edited parameter.
        /// </summary>
        public ICommand TerminateCmd
        {
            get
            {
                return _terminateCmd ?? (_terminateCmd = new RelayCommand<object>(
                    (object param) =>
                    {
                        this.gasParameterVM.Value = resultText;
                    }));
            }
        }

        /// <summary>
        /// Clearing goes through the FilterText setter, so the filter is rerun on the empty text.
        /// </summary>
        public ICommand DeleteFilterCmd
        {
            get
            {
                return _deleteFilterCmd ?? (_deleteFilterCmd = new RelayCommand<object>(
                    (object param) =>
                    {
                        FilterText = "";
                    }));
            }
        }

        /// <summary>
        /// All five Use flags follow the same pattern: store the flag in the settings, then rebuild
        /// ResultText from the selected gas so the text matches the new selection of fields.
        /// </summary>
        public bool UseDesignation
        {
            get { return GasDialog.UseDesignation; }
            set
            {
                if (GasDialog.UseDesignation != value)
                {
                    GasDialog.UseDesignation = value;
                    if(SelectedItemListView!=null)
                        ResultText = CreateGasText(SelectedItemListView);
                    RaisePropertyChanged("UseDesignation");
                }
            }
        }

        public bool UseManufacturer
        {
            get { return GasDialog.UseManufacturer; }
            set
            {
                if (GasDialog.UseManufacturer != value)
                {
                    GasDialog.UseManufacturer = value;
                    if (SelectedItemListView != null)
                        ResultText = CreateGasText(SelectedItemListView);
                    RaisePropertyChanged("UseManufacturer");
                }
            }
        }

        public bool UseReference
        {
            get { return GasDialog.UseReference; }
            set
            {
                if (GasDialog.UseReference != value)
                {
                    GasDialog.UseReference = value;
                    if (SelectedItemListView != null)
                        ResultText = CreateGasText(SelectedItemListView);
                    RaisePropertyChanged("UseReference");
                }
            }
        }

        public bool UseSymbol
        {
            get { return GasDialog.UseSymbol; }
            set
            {
                if (GasDialog.UseSymbol != value)
                {
                    GasDialog.UseSymbol = value;
                    if (SelectedItemListView != null)
                        ResultText = CreateGasText(SelectedItemListView);
                    RaisePropertyChanged("UseSymbol");
                }
            }
        }

        public bool UseTradename
        {
            get { return GasDialog.UseTradename; }
            set
            {
                if (GasDialog.UseTradename != value)
                {
                    GasDialog.UseTradename = value;
                    if (SelectedItemListView != null)
                        ResultText = CreateGasText(SelectedItemListView);
                    RaisePropertyChanged("UseTradename");
                }
            }
        }
        private RelayCommand<string> filterCmd;
        public ICommand FilterCmd
        {
            get
            {
                // The command is built lazily and cached in filterCmd, so FilterText and the view
                // share one instance.
                return filterCmd ?? (filterCmd = new RelayCommand<string>(
                    (string filterString) =>
                    {
                        // Space-separated terms are ANDed: "abc x" keeps a node only if its
                        // SearchText contains both "abc" and "x", ignoring case.
                        string[] searchItems = filterString.Split(' ');
                        GasesHierarchy.Filter(n => {
                            bool retVal = true;
                            foreach (var s in searchItems)
                            {
                                // Nodes with a null ResultName skip every term, so retVal stays
                                // true and they always pass the node predicate.
                                if (n.ResultName != null)
                                {
                                    retVal &= n.SearchText.ToLower().Contains(s.ToLower());
                                }
                            }
                            return retVal; 
                        }, i =>
                        {
                            bool retVal = true;
                            foreach (var s in searchItems)
                            {
                                // The second predicate tests gases by GasIdentifier with the same
                                // case-insensitive AND over all terms.
                                retVal &= i.GasIdentifier.ToLower().Contains(s.ToLower());
                            }
                            return retVal;
                        });
                    }));
            }
        }
        /// <summary>
        /// processNumber -1 means no process restriction; purgingGases restricts the dialog to
        /// purging-gas groups.
        /// </summary>
        public GasDialogVM(ParameterVM gasParameterVM, GasDialogSettings gasDialogSettings, int processNumber = -1, bool purgingGases = false)
        {
            this.gasParameterVM = gasParameterVM;
            this.GasDialog = gasDialogSettings;

            var gasGroups = GasManager.Instance.GasGroups;
            if (processNumber != -1)
            {
                // A group stays if it lists this process or is marked for all processes.
                gasGroups = gasGroups.Where(group => group.ProcessNumbers.Contains(processNumber) || group.AllProcesses);
            }

            if (purgingGases)
            {
                gasGroups = gasGroups.Where(group => group.IsPurgingGas);
            }

            // Only gases whose group survived both filters are offered; groups left without gases
            // still appear through JoinGasGroupGas.
            var gases = GasManager.Instance.Gases.Where(gas => gasGroups.Contains(gas.GasGroup));

            FillGasHierachy(gases, gasGroups);
            // Runs after the tree is built so the dialog opens showing the parameter's current
            // value.
            ResultText = gasParameterVM.Value;
        }

        /// <summary>
        /// Recursively copies a generated tree of join elements into a tree of gases. Children are
        /// converted first and linked back through Father, and node text fields are copied
        /// unchanged.
        /// </summary>
        private TreeNode<Gas> ConvertToGasTree(TreeNode<GasGroupJoinElement> node)
        {
            TreeNode<Gas> convertedTree = new TreeNode<Gas>();
            foreach (TreeNode<GasGroupJoinElement> child in node.Children)
            {
                TreeNode<Gas> convertedChild = ConvertToGasTree(child);
                convertedChild.Father = convertedTree;
                convertedTree.Children.Add(convertedChild);
            }

            // Join elements for groups without a gas carry a null Gas; those are dropped here, so
            // such nodes have no matching gases.
            convertedTree.MatchingItems = node.MatchingItems.Select((GasGroupJoinElement p) => p.Gas).Where(g => g != null);
            convertedTree.NodeName = node.NodeName;
            convertedTree.ResultName = node.ResultName;
            convertedTree.Description = node.Description;
            convertedTree.SearchText = node.SearchText;
            return convertedTree;
        }

        /// <summary>
        /// Joins the enabled fields in a fixed order with single spaces: manufacturer, trade name,
        /// reference, group symbol, designation. With only UseManufacturer and UseSymbol on, the
        /// result is "&lt;Manufacturer&gt; &lt;Symbol&gt;".
        /// </summary>
        private string CreateGasText(Gas gas)
        {
            if (gas == null)
                return "";

            StringBuilder resultString = new StringBuilder();

            // isEmpty tracks whether a field has been written yet, so a separator goes only
            // between fields and never leads.
            bool isEmpty = true;
            if (UseManufacturer)
            {
                resultString.Append(gas.Manufacturer);
                isEmpty = false;
            }

            if (UseTradename)
            {
                if (!isEmpty)
                    resultString.Append(' ');
                resultString.Append(gas.TradeName);
                isEmpty = false;
            }

            if (UseReference)
            {
                if (!isEmpty)
                    resultString.Append(' ');
                resultString.Append(gas.Reference);
                isEmpty = false;
            }

            if (UseSymbol)
            {
                if (!isEmpty)
                    resultString.Append(' ');
                resultString.Append(gas.GasGroup.Symbol);
                isEmpty = false;
            }

            if (UseDesignation)
            {
                if (!isEmpty)
                    resultString.Append(' ');
                resultString.Append(gas.Designation);
                isEmpty = false;
            }
            // With every flag off, the result is an empty string.
            return resultString.ToString();
        }

        /// <summary>
        /// Describes the tree levels for TreeGenerator and wraps the result in a TreeNodeVM that
        /// becomes GasesHierarchy.
        /// </summary>
        private void FillGasHierachy(IEnumerable<Gas> gases, IEnumerable<GasGroup> gasGroups)
        {
            TreeGenerator.TreeLevel<GasGroupJoinElement>[] orderProps =

            new TreeGenerator.TreeLevel<GasGroupJoinElement>[]
            {   new TreeGenerator.TreeLevel<GasGroupJoinElement>()
            { 
                // Level one groups by group symbol. Its name and search text are "<Reference>
                // <Symbol>", or just the symbol for a group with no gas.
                PropertyName = "GasGroup.Symbol",
                ResultNameGenerator = (GasGroupJoinElement p) => {
                    if (p.Gas != null)
                        return string.Format("{0} {1}", p.Gas.Reference, p.GasGroup.Symbol);
                    else
                        return string.Format("{0}", p.GasGroup.Symbol);
                }, 
                DescriptionGenerator = (GasGroupJoinElement p) => {
                    string rates = string.Empty;
                    // The description lists the group's non-empty rates in order CO2, O2, Ar, He,
                    // H2, N2, NO, separated by ", "; with only CO2Rate "18" and ArRate "82" it
                    // gives "18, 82".
                    string[] ratesString = new string[] { p.GasGroup.CO2Rate, p.GasGroup.O2Rate, p.GasGroup.ArRate, p.GasGroup.HeRate, p.GasGroup.H2Rate, p.GasGroup.N2Rate, p.GasGroup.NORate };
                    int concated = 0;
                    for (int i = 0; i < ratesString.Length; i++)
                    {
                        if (ratesString[i] != null && ratesString[i] != string.Empty)
                        {
                            if(concated>0)
                                rates += ", ";
                            concated++;
                            rates+= ratesString[i];
                        }
                    }
                    return rates;
                },
                SearchTextGenerator = (GasGroupJoinElement p) => {
                    if (p.Gas != null)
                        return string.Format("{0} {1}", p.Gas.Reference, p.GasGroup.Symbol);
                    else
                        return string.Format("{0}", p.GasGroup.Symbol);
                }
            },
            new TreeGenerator.TreeLevel<GasGroupJoinElement>()
            {   PropertyName = "Gas.Manufacturer",
                ResultNameGenerator = (GasGroupJoinElement p) => { return string.Format("{0} {1} {2}", p.Gas.Manufacturer, p.Gas.Reference, p.GasGroup.Symbol); },
                DescriptionGenerator = (GasGroupJoinElement p) => { return null; },
                SearchTextGenerator = (GasGroupJoinElement p) => { return string.Format("{0} {1} {2}", p.Gas.Manufacturer, p.Gas.Reference, p.GasGroup.Symbol); }
            }
            };
            // The join list is already sorted by group symbol before it reaches the generator.
            var generatedTreeRoot = TreeGenerator.GenerateTree(JoinGasGroupGas(gases, gasGroups), orderProps, true);
            this.GasesHierarchy = new TreeNodeVM<Gas>(ConvertToGasTree(generatedTreeRoot));
            // Selection is tracked through this handler on the root view model.
            GasesHierarchy.PropertyChanged += GasesHierarchy_PropertyChanged;
        }

        /// <summary>
        /// Only a node turning selected updates SelectedItemHierarchy; deselection is ignored.
        /// </summary>
        void GasesHierarchy_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            TreeNodeVM<Gas> vm = (TreeNodeVM<Gas>)sender;
            if (e.PropertyName == "IsSelected" && vm.IsSelected)
            {
                SelectedItemHierarchy = vm;
            }
        }

        /// <summary>
        /// Pairs a gas with its group; Gas is null for a group that has no gases.
        /// </summary>
        private class GasGroupJoinElement
        {
            public Gas Gas { get; set; }
            public GasGroup GasGroup { get; set; }
        }

        /// <summary>
        /// Returns one element per gas plus one per group that no gas belongs to, so empty groups
        /// still get a tree node.
        /// </summary>
        private IEnumerable<GasGroupJoinElement> JoinGasGroupGas(IEnumerable<Gas> gases, IEnumerable<GasGroup> gasGroups)
        {
            // Groups that appear as the group of some gas are removed, leaving only groups without
            // gases.
            var gasGroupWithoutGas = gasGroups.Except(gases.Select(g => g.GasGroup).Distinct());
            List<GasGroupJoinElement> result = new List<GasGroupJoinElement>();
            foreach (Gas gas in gases)
            {
                result.Add(new GasGroupJoinElement { Gas = gas, GasGroup = gas.GasGroup });
            }
            foreach (GasGroup gasGroup in gasGroupWithoutGas)
            {
                result.Add(new GasGroupJoinElement { Gas = null, GasGroup = gasGroup });
            }
            // Sorted by group symbol using string.CompareTo, which is culture-sensitive; List.Sort
            // is unstable, so elements with equal symbols keep no set order.
            result.Sort((GasGroupJoinElement e1, GasGroupJoinElement e2) => { return e1.GasGroup.Symbol.CompareTo(e2.GasGroup.Symbol); });
            return result;
        }
    }
}
