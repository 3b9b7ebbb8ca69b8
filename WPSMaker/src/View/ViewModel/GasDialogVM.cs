/*
 * Provides the gas picker dialog's data: a two-level tree of gas groups and the gases within them,
 * a text filter over that tree, and the text that will be written back into a gas parameter. The
 * constructor narrows GasManager's groups by process number and purging flag, and keeps only gases
 * whose group survived. It pairs each gas with its group, builds the tree with TreeGenerator, and
 * wraps it in a TreeNodeVM. Selecting a tree node sets ResultText to the node's result name.
 * Selecting a gas in the list rebuilds ResultText from the Use* flags held in the document
 * settings. The parameter itself is changed only when TerminateCmd runs.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Util;
using WPSMaker.View.Dialogs;

namespace WPSMaker.View.ViewModel
{
    class GasDialogVM : PropertyChangedBase, INotifyPropertyChanged
    {
        /// <summary>
        /// The dialog whose data grid is moved back to its first row each time a different tree
        /// node is selected.
        /// </summary>
        private GasDialog gasDialog;
        /// <summary>
        /// The parameter being edited; its Value seeds ResultText, it receives ResultText on
        /// TerminateCmd, and its document settings hold the Use* flags.
        /// </summary>
        private ParameterVM gasParameterVM;

        /// <summary>
        /// A processNumber of -1 means no process restriction, and purgingGases true keeps only
        /// purging-gas groups; when both are given a group must pass both filters.
        /// </summary>
        public GasDialogVM(GasDialog gasDialog, ParameterVM gasParameterVM, int processNumber = -1, bool purgingGases = false)
        {
            this.gasDialog = gasDialog;
            this.gasParameterVM = gasParameterVM;

            IEnumerable<GasGroup> gasGroups = GasManager.Instance.GasGroups;
            if (processNumber != -1)
            {
                // Groups marked AllProcesses pass regardless of their process list; with
                // processNumber 135, a group listing {131, 135} passes, and so does any
                // AllProcesses group.
                gasGroups = gasGroups.Where(group => group.ProcessNumbers.Contains(processNumber) || group.AllProcesses);
            }
            if (purgingGases)
            { gasGroups = gasGroups.Where(group => group.IsPurgingGas); }
            // gasGroups is still a deferred LINQ query, so the filters above are re-run for each
            // Contains check as the gases are enumerated.
            IEnumerable<Gas> gases = GasManager.Instance.Gases.Where(gas => gasGroups.Contains(gas.GasGroup));

            FillGasHierachy(gases, gasGroups);

            // Starting from the parameter's current text means running TerminateCmd without
            // selecting anything writes the same value back.
            ResultText = gasParameterVM.Value;
        }

        /// <summary>
        /// One flat row of the tree input; Gas is null for a group that has no gases, so empty
        /// groups still get a node.
        /// </summary>
        private class GasGroupJoinElement
        {
            public Gas Gas { get; set; }
            public GasGroup GasGroup { get; set; }
        }

        /// <summary>
        /// Yields one row per gas plus one gas-less row per group that no gas references, sorted by
        /// group symbol; with groups {A, B} and one gas in A the result is [(gas, A), (null, B)].
        /// </summary>
        private IEnumerable<GasGroupJoinElement> JoinGasGroupGas(IEnumerable<Gas> gases, IEnumerable<GasGroup> gasGroups)
        {
            var groupWithoutGas = gasGroups.Except(gases.Select(g => g.GasGroup).Distinct());
            var list = new List<GasGroupJoinElement>();
            foreach (var gas in gases)
            {
                list.Add(new GasGroupJoinElement() { Gas = gas, GasGroup = gas.GasGroup });
            }
            foreach (var gasGroup in groupWithoutGas)
            {
                list.Add(new GasGroupJoinElement() { Gas = null, GasGroup = gasGroup });
            }
            // List.Sort is not stable, so rows sharing a symbol may come out in any order relative
            // to each other.
            list.Sort((e1, e2) => e1.GasGroup.Symbol.CompareTo(e2.GasGroup.Symbol));
            return list;
        }

        /// <summary>
        /// Recursively copies the generated tree into a TreeNode&lt;Gas&gt; of the same shape and
        /// texts, setting each copied child's Father to its new parent. Matching items drop the
        /// null gases from gas-less group rows, so an empty group becomes a node with no items.
        /// </summary>
        private TreeNode<Gas> ConvertToGasTree(TreeNode<GasDialogVM.GasGroupJoinElement> node)
        {
            var newNode = new TreeNode<Gas>();
            foreach (var child in node.Children)
            {
                var newChild = ConvertToGasTree(child);
                newChild.Father = newNode;
                newNode.Children.Add(newChild);
            }
            // Select and Where are lazy, so this sequence reads node.MatchingItems each time it is
            // enumerated rather than once here.
            newNode.MatchingItems = node.MatchingItems.Select(p => p.Gas).Where(g => g != null);
            newNode.NodeName = node.NodeName;
            newNode.ResultName = node.ResultName;
            newNode.Description = node.Description;
            newNode.SearchText = node.SearchText;
            return newNode;
        }

        /// <summary>
        /// The first level groups rows by group symbol and the second by manufacturer within that
        /// group; each level supplies the generators for a node's result text, description and
        /// search text.
        /// </summary>
        private void FillGasHierachy(IEnumerable<Gas> gases, IEnumerable<GasGroup> gasGroups)
        {
            var levels = new TreeGenerator.TreeLevel<GasDialogVM.GasGroupJoinElement>[] {
                new TreeGenerator.TreeLevel<GasGroupJoinElement>() { 
                    // The grouping key is a string property path into the join row, so renaming
                    // GasGroup.Symbol or Gas.Manufacturer requires updating these strings as well.
                    PropertyName = "GasGroup.Symbol",
                    ResultNameGenerator = (p => string.Format("{0} {1}", p.GasGroup.Reference, p.GasGroup.Symbol)),
                    DescriptionGenerator = (p => 
                    {
                        // Lists the group's non-empty rates in the fixed order CO2, O2, Ar, He,
                        // H2, N2, NO, separated by ", "; with only CO2Rate "18" and ArRate "82"
                        // set this gives "18, 82", and with none set it gives "".
                        string description = string.Empty;
                        string[] contents = { p.GasGroup.CO2Rate, p.GasGroup.O2Rate, p.GasGroup.ArRate, p.GasGroup.HeRate, p.GasGroup.H2Rate, p.GasGroup.N2Rate, p.GasGroup.NORate };
                        int contentCounter = 0;
                        for (int i = 0; i < contents.Length; i++){
                            if(contents[i] != null && contents[i] != string.Empty){
                                // The separator is added only before the second and later entries,
                                // so the text never starts with a comma.
                                if(contentCounter > 0){
                                    description += ", ";
                                }
                                contentCounter++;
                                description += contents[i];
                            }
                        }
                        return description;
                    }),
                    SearchTextGenerator = (p => string.Format("{0} {1}", p.GasGroup.Reference, p.GasGroup.Symbol))
                },
                new TreeGenerator.TreeLevel<GasGroupJoinElement>() { 
                    PropertyName = "Gas.Manufacturer",
                    ResultNameGenerator = (p => string.Format("{0} {1} {2}", p.Gas.Manufacturer, p.GasGroup.Reference, p.GasGroup.Symbol)),
                    DescriptionGenerator = (p => null),
                    SearchTextGenerator = (p => string.Format("{0} {1} {2}", p.Gas.Manufacturer, p.GasGroup.Reference, p.GasGroup.Symbol))
                }
            };

            // The tree is built from the joined rows and then copied into Gas nodes before being
            // wrapped for the view.
            var gasTree = TreeGenerator.GenerateTree<GasGroupJoinElement>(JoinGasGroupGas(gases, gasGroups), levels, true);
            GasesHierarchy = new TreeNodeVM<Gas>(ConvertToGasTree(gasTree));
            // Only this root instance is subscribed; assigning another tree to GasesHierarchy
            // elsewhere would not carry the handler over.
            GasesHierarchy.PropertyChanged += new PropertyChangedEventHandler(GasesHierarchy_PropertyChanged);
        }


        /// <summary>
        /// Reacts only when IsSelected turns true; deselection is ignored, so SelectedItemHierarchy
        /// keeps the last node selected.
        /// </summary>
        void GasesHierarchy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            TreeNodeVM<Gas> nodeVM = (TreeNodeVM<Gas>)sender;
            if (e.PropertyName == "IsSelected" && nodeVM.IsSelected)
            {
                SelectedItemHierarchy = nodeVM;
            }
        }

        /// <summary>
        /// Created on first access and reused afterwards; FilterText also runs it directly through
        /// this property.
        /// </summary>
        private RelayCommand<string> filterCmd;
        public ICommand FilterCmd
        {
            get
            {
                if (filterCmd == null)
                {
                    // The filter text is split on single spaces and every term must match,
                    // ignoring case; "ar 82" keeps nodes whose search text contains both "ar" and
                    // "82". Consecutive spaces produce empty terms, which match everything because
                    // Contains("") is true.
                    filterCmd = new RelayCommand<string>(filterString =>
                    {
                        string[] searchItems = filterString.Split(' ');
                        Predicate<TreeNode<Gas>> nodeFilter = (n => {
                            bool result = true;
                            foreach (var item in searchItems)
                            {
                                // A node whose ResultName is null skips every term and therefore
                                // passes.
                                if (n.ResultName != null)
                                {
                                    result &= n.SearchText.ToLower().Contains(item.ToLower());
                                }
                            }
                            return result;
                        });

                        // Gases are matched on GasIdentifier rather than on node search text,
                        // using the same every-term rule.
                        Predicate<Gas> itemFilter = (n =>
                        {
                            bool result = true;
                            foreach (var item in searchItems)
                            {
                                result &= n.GasIdentifier.ToLower().Contains(item.ToLower());
                            }
                            return result;
                        });

                        this.GasesHierarchy.Filter(nodeFilter, itemFilter);
                    });
                }
                return filterCmd;
            }
        }

        private RelayCommand<Object> _deleteFilterCmd;
        public ICommand DeleteFilterCmd
        {
            get
            {
                if (_deleteFilterCmd == null)
                {
                    _deleteFilterCmd = new RelayCommand<object>(param =>
                    {
                        // Going through FilterText reruns FilterCmd with "", which splits into a
                        // single empty term that matches every node and gas, so the unfiltered
                        // view returns.
                        FilterText = "";
                    });
                }
                return _deleteFilterCmd;
            }
        }

        private RelayCommand<Object> _terminateCmd;
        public ICommand TerminateCmd
        {
            get
            {
                if (_terminateCmd == null)
                {
                    _terminateCmd = new RelayCommand<object>(param =>
                    {
                        // This is the only place the dialog writes to the parameter; closing
                        // without running the command leaves the parameter unchanged.
                        gasParameterVM.Value = resultText;
                    });
                }
                return _terminateCmd;
            }
        }

        #region UseManufacturer, UseTradename, UseReferenceNo, UseSymbol Flags

        /// <summary>
        /// The Use* flags are read from and written to the document settings rather than to this
        /// view model, so every dialog on the same document sees the last choice made.
        /// </summary>
        public bool UseManufacturer
        {
            get
            {
                return gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseManufacturer;
            }
            set
            {
                if (gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseManufacturer != value)
                {
                    gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseManufacturer = value;
                    // The text is rebuilt only when a gas is selected in the list; if the current
                    // text came from a tree node, toggling a flag leaves it unchanged.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateGasText(SelectedItemListView);
                    }

                    OnPropertyChanged("UseManufacturer");
                }
            }
        }

        public bool UseTradename
        {
            get
            {
                return gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseTradename;
            }
            set
            {
                if (gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseTradename != value)
                {
                    gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseTradename = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateGasText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseTradename");
                }
            }
        }

        public bool UseReference
        {
            get
            {
                return gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseReference;
            }
            set
            {
                if (gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseReference != value)
                {
                    gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseReference = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateGasText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseReference");
                }
            }
        }

        public bool UseSymbol
        {
            get
            {
                return gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseSymbol;
            }
            set
            {
                if (gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseSymbol != value)
                {
                    gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseSymbol = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateGasText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseSymbol");
                }
            }
        }

        public bool UseDesignation
        {
            get
            {
                return gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseDesignation;
            }
            set
            {
                if (gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseDesignation != value)
                {
                    gasParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.GasDialog.UseDesignation = value;
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateGasText(SelectedItemListView);
                    }
                    OnPropertyChanged("UseDesignation");
                }
            }
        }

        #endregion

        #region Localizations
        /// <summary>
        /// Each label is looked up through LocalizationManager on every read, and none of these
        /// properties raises a change notification.
        /// </summary>
        public string FilterLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("Filter");
            }
        }

        public string DesignationLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("Designation");
            }
        }

        public string SymbolLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("Symbol");
            }
        }

        public string CO2RateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("CO2");
            }
        }

        public string O2RateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("O2");
            }
        }

        public string ArRateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("Ar");
            }
        }

        public string HeRateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("He");
            }
        }

        public string H2RateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("H2");
            }
        }

        public string N2RateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("N2");
            }
        }

        public string NORateLabel
        {
            get
            {
                return LocalizationManager.Instance.Localize("NO");
            }
        }
        #endregion

        private string filterText;
        public string FilterText
        {
            get
            {
                return filterText;
            }
            set
            {
                // The equality check stops the same text from filtering twice; each real change
                // reruns FilterCmd immediately, before the change notification is raised.
                if (filterText != value)
                {
                    filterText = value;
                    FilterCmd.Execute(filterText);
                    OnPropertyChanged("FilterText");
                }
            }
        }

        private string resultText;
        /// <summary>
        /// Set by tree selection, list selection and flag toggles; TerminateCmd copies it into the
        /// parameter.
        /// </summary>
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

        private TreeNodeVM<Gas> _gasesHierachy;
        public TreeNodeVM<Gas> GasesHierarchy
        {
            get
            {
                return _gasesHierachy;
            }
            set
            {
                if (_gasesHierachy != value)
                {
                    _gasesHierachy = value;
                    OnPropertyChanged("GasesHierarchy");
                }
            }
        }

        private TreeNodeVM<Gas> _selectedItemHierarchy;
        public TreeNodeVM<Gas> SelectedItemHierarchy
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
                    // Takes the node's own result name, for example the reference and symbol for a
                    // group node, and then selects the first row of the grid.
                    ResultText = value.TreeData.ResultName;
                    OnPropertyChanged("SelectedItemHierarchy");
                    gasDialog.DGrid.SelectedIndex = 0;
                }
            }
        }

        private Gas _selectedItemList;
        public Gas SelectedItemListView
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
                    // A null list selection keeps the previous ResultText instead of clearing it.
                    if (value != null)
                    {
                        ResultText = CreateGasText(value);
                    }
                    OnPropertyChanged("SelectedItemListView");
                }
            }
        }

        /// <summary>
        /// Joins the enabled parts in the fixed order manufacturer, trade name, group reference,
        /// group symbol, designation, with single spaces between them; with only UseManufacturer
        /// and UseSymbol on, the result is the manufacturer, a space, then the symbol. A null gas,
        /// or all flags off, gives "".
        /// </summary>
        private string CreateGasText(Gas gas)
        {
            if (gas == null)
            {
                return "";
            }

            var gasText = new System.Text.StringBuilder();
            // Stays true until the first enabled part is added, so a space is written only between
            // parts and never at the start.
            var isFirstString = true;

            if (UseManufacturer)
            {
                gasText.Append(gas.Manufacturer);
                isFirstString = false;
            }
            if (UseTradename)
            {
                if (!isFirstString)
                {
                    gasText.Append(' ');
                }
                gasText.Append(gas.TradeName);
                isFirstString = false;
            }
            if (UseReference)
            {
                if (!isFirstString)
                {
                    gasText.Append(' ');
                }
                gasText.Append(gas.GasGroup.Reference);
                isFirstString = false;
            }
            if (UseSymbol)
            {
                if (!isFirstString)
                {
                    gasText.Append(' ');
                }
                gasText.Append(gas.GasGroup.Symbol);
                isFirstString = false;
            }
            if (UseDesignation)
            {
                if (!isFirstString)
                {
                    gasText.Append(' ');
                }
                gasText.Append(gas.Designation);
                isFirstString = false;
            }

            return gasText.ToString();
        }
    }
}
