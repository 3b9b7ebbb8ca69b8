/*
 * Lets the user pick a filler metal from a manufacturer/trade-name tree and writes the chosen text
 * back into a parameter. The constructor builds the tree from the shared filler-metal list and
 * seeds ResultText from the parameter's current value. Typing in FilterText narrows the tree, and
 * choosing a tree node resets the grid to its first row. A grid selection, or a toggle of the Use*
 * flags, rebuilds ResultText from the selected metal. TerminateCmd then writes ResultText to the
 * parameter and fills or clears the sibling trade-name and manufacturer parameters, depending on
 * whether the text was left as generated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using WPSMaker.Util;
using WPSCommon.Util;
using WPSMaker.Domain;
using System.Windows.Input;
using WPSMaker.View.Dialogs;

namespace WPSMaker.View.ViewModel
{
    class FillerMetalDialogVM : PropertyChangedBase,System.ComponentModel.INotifyPropertyChanged
    {

        /// <summary>
        /// The dialog's grid is reached through this when a tree node is selected.
        /// </summary>
        FillerMetalDialog fillerMetalDialog;
        /// <summary>
        /// The parameter being edited; its document settings also hold the three Use* flags.
        /// </summary>
        ParameterVM metalParameterVM;
        /// <summary>
        /// Last non-null grid selection. It is never cleared by a null selection, so TerminateCmd
        /// still sees the previous pick.
        /// </summary>
        FillerMetal resultFillerMetal;

       RelayCommand<string> filterCmd;
        RelayCommand<object> _deleteFilterCmd;
        RelayCommand<object> _terminateCmd;

        string filterText;
        string resultText;
        TreeNodeVM<FillerMetal> _fillerMetalsHierachy;
        TreeNodeVM<FillerMetal> _selectedItemHierarchy;
        FillerMetal _selectedItemList;



        public FillerMetalDialogVM(FillerMetalDialog fillerMetalDialog,ParameterVM metalParameterVM)
        {
            this.fillerMetalDialog = fillerMetalDialog;
            this.metalParameterVM = metalParameterVM;
            this.FillFillerMetalHierachy(Util.FillerMetalManager.Instance.FillerMetals);

            this.ResultText = metalParameterVM.Value;
        }

        /// <summary>
        /// Builds a two-level tree (Manufacturer, then TradeName) and wraps it in a TreeNodeVM.
        /// Description and result names are empty strings at both levels. Search text is
        /// "Manufacturer" for the first level and "Manufacturer TradeName" for the second.
        /// Replacing FillerMetalsHierarchy discards any earlier subscription target, so the handler
        /// is attached to the new root each time.
        /// </summary>
        private void FillFillerMetalHierachy(IEnumerable<FillerMetal> fillerMetals)
        {
            Func<FillerMetal, string> descriptionGenerator=( e) => {
                return string.Empty;
            };

            Func<FillerMetal, string> resultNameGenerator=( e) => {
                return string.Empty;
            };

            Func<FillerMetal, string>manufacturerSearchText=(e) => {
                return e.Manufacturer;
            };
            Func<FillerMetal, string> tradeNameSearchText = (e) => {
                return string.Format("{0} {1}", e.Manufacturer, e.TradeName);
            };
            TreeGenerator.TreeLevel<FillerMetal>[] levels = new TreeGenerator.TreeLevel<FillerMetal>[] {
            new TreeGenerator.TreeLevel<FillerMetal>(){
                PropertyName="Manufacturer",
                DescriptionGenerator=descriptionGenerator,
                ResultNameGenerator=resultNameGenerator,
                SearchTextGenerator=manufacturerSearchText},
            new TreeGenerator.TreeLevel<FillerMetal>(){PropertyName="TradeName",
                DescriptionGenerator=resultNameGenerator,
                ResultNameGenerator=resultNameGenerator,
                SearchTextGenerator=tradeNameSearchText}};

            var tree = TreeGenerator.GenerateTree(fillerMetals, levels,true);

            this.FillerMetalsHierarchy = new TreeNodeVM<FillerMetal>(tree);

            this.FillerMetalsHierarchy.PropertyChanged+=new System.ComponentModel.PropertyChangedEventHandler(FillerMetalsHierarchy_PropertyChanged);


        }

        /// <summary>
        /// Reacts only to IsSelected turning true on the node that raised the event; deselection
        /// leaves SelectedItemHierarchy unchanged.
        /// </summary>
        void FillerMetalsHierarchy_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            TreeNodeVM<FillerMetal> node = (TreeNodeVM<FillerMetal>)sender;

            if (e.PropertyName == "IsSelected" && node.IsSelected)
            {
                this.SelectedItemHierarchy = node;
            }


        }

        public ICommand FilterCmd
        {
            get
            {
 
                if (this.filterCmd == null)
                {
                    // The filter text is split on single spaces and each term must match,
                    // case-insensitively. For example, "abc 12" gives ["abc","12"]. A double space
                    // yields an empty term, which every string contains, so it matches everything.
                    Action<string> action=(filterString) =>
                    {
                        string[] searchItems = filterString.Split(' ');
                        // Only nodes with a non-null ResultName are tested against the terms; the
                        // rest keep found = true and pass.
                        Predicate<TreeNode<FillerMetal>> nodeFilter = (n) =>
                        {
                            bool found = true;

                            foreach (string s in searchItems)
                            {
                                if (n.ResultName != null)
                                {
                                    found &= n.SearchText.ToLower().Contains(s.ToLower());
                                }
                            }

                            return found;
                        };

                        // Leaf metals match when FillerMetalIdentifier contains every term, so ""
                        // (after DeleteFilterCmd) matches all metals.
                        Predicate<FillerMetal> itemFilter = (n) =>
                        {
                            bool found = true;
                            foreach (string s in searchItems)
                            {
                                found &= n.FillerMetalIdentifier.ToLower().Contains(s.ToLower());
                            }
                            return found;
                        };



                        this.FillerMetalsHierarchy.Filter(nodeFilter,itemFilter);

                    };
                    this.filterCmd = new RelayCommand<string>(action);
                  }
                return this.filterCmd;
            }
        }

        public ICommand DeleteFilterCmd
        {
            get
            {
                Action<object> action = (param) =>
                {
                    // Goes through the FilterText setter, which re-runs the filter with "" and so
                    // shows the whole tree again.
                    this.FilterText = "";

                };

                if (this._deleteFilterCmd == null)
                {
                    this._deleteFilterCmd = new RelayCommand<object>(action);
                }
                return this._deleteFilterCmd;
            }
        }

        public ICommand TerminateCmd
        {
            get
            {
                Action<object> action = (param) =>
                {
                    // brandname is the dialog's own parameter. The two lookups find the
                    // "Brandname" and "Manufacturer" parameters of the "FillerMetal" group in the
                    // same welding process.
                    ParameterVM brandname = this.metalParameterVM;
                    ParameterVM tradeName = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "Brandname", this.metalParameterVM.LayerVM.WeldingProcessVM.ParameterGroupVMs);
                    ParameterVM manufacturer = ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName("FillerMetal", "Manufacturer", this.metalParameterVM.LayerVM.WeldingProcessVM.ParameterGroupVMs);

                   brandname.Value=this.resultText;
                   // ResultText equals the text generated from resultFillerMetal only if the user
                   // kept the generated text. Then the metal's trade name and manufacturer are
                   // copied; otherwise both are cleared. Example: if the user opens the dialog on
                   // "Old text" and picks nothing, resultFillerMetal is null and generates "".
                   // "Old text" != "", so both fields are cleared.
                   if (this.resultText == this.CreateFillerMetalText(this.resultFillerMetal))
                   {
                       if (this.resultFillerMetal != null)
                       {
                           tradeName.Value = this.resultFillerMetal.TradeName;
                           manufacturer.Value = this.resultFillerMetal.Manufacturer;
                       }
                       else
                       {
                           tradeName.Value = "";
                           manufacturer.Value = "";
                       }


                   }else{
                       tradeName.Value = "";
                       manufacturer.Value = "";
                   }

                };

                if (this._terminateCmd == null)
                {
                    this._terminateCmd = new RelayCommand<object>(action);
                }
                return this._terminateCmd;
            }
        }


        public string FilterText
        {
            get
            {
                return this.filterText;
            }
            set
            {
                // The filter runs before the change notification, so bound views see an already
                // filtered tree.
                if (this.filterText != value)
                {
                    this.filterText = value;
                    this.FilterCmd.Execute(this.filterText);
                    this.OnPropertyChanged("FilterText");
                }
            }

        }

        public string ResultText
        {
            get
            {
                return this.resultText;
            }
            set
            {
                if (this.resultText != value)
                {
                    this.resultText = value;
                    
                    this.OnPropertyChanged("ResultText");
                }
            }

        }

        /// <summary>
        /// The flag is stored in the document's settings, not in this view model, so it survives
        /// the dialog. A change regenerates ResultText from the current grid selection; with no
        /// selection the text stays as it is.
        /// </summary>
        public bool UseReference
        {
            get
            {
                return this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseReference;
            }
            set
            {
                if (this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseReference != value)
                {
                    this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseReference =value;
                    if (this.SelectedItemListView != null)
                    {
                        this.ResultText = this.CreateFillerMetalText(this.SelectedItemListView);
                    }


                    this.OnPropertyChanged("UseReference");
                }
            }
            
        }

        /// <summary>
        /// Same pattern as UseReference, for the metal's Name part of the result text.
        /// </summary>
        public bool UseName
        {
            get
            {
                return this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseName;
            }
            set
            {
                if (this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseName != value)
                {
                    this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseName =value;
                    if (this.SelectedItemListView != null)
                    {
                        this.ResultText = this.CreateFillerMetalText(this.SelectedItemListView);
                    }


                    this.OnPropertyChanged("UseName");
                }
            }

        }
        /// <summary>
        /// Same pattern as UseReference, for the metal's Number part of the result text.
        /// </summary>
        public bool UseNumber
        {
            get
            {
                return this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseNumber;
            }
            set
            {
                if (this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseNumber != value)
                {
                    this.metalParameterVM.WpsDocumentVM.WpsDocument.DocumentSettings.FillerMetalDialog.UseNumber = value;
                    if (this.SelectedItemListView != null)
                    {
                        this.ResultText = this.CreateFillerMetalText(this.SelectedItemListView);
                    } 


                    this.OnPropertyChanged("UseNumber");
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

       
        public TreeNodeVM<FillerMetal> FillerMetalsHierarchy
        {
            get
            {
                return this._fillerMetalsHierachy;
            }
            set
            {
                if (this._fillerMetalsHierachy != value)
                {
                    this._fillerMetalsHierachy = value;
                    this.OnPropertyChanged("FillerMetalsHierarchy");
                }
            }
        }
        public TreeNodeVM<FillerMetal> SelectedItemHierarchy
        {
            get
            {
                return this._selectedItemHierarchy;
            }
            set
            {
                if (this._selectedItemHierarchy != value)
                {
                    this._selectedItemHierarchy = value;
                    this.OnPropertyChanged("SelectedItemHierarchy");
                    // Moves the grid to its first row after each tree selection change.
                    this.fillerMetalDialog.DGrid.SelectedIndex = 0;
                }
            }
        }

        public FillerMetal SelectedItemListView
        {
            get
            {
                return this._selectedItemList;
            }
            set
            {
                if (this._selectedItemList != value)
                {
                    this._selectedItemList = value;

                    // A null selection (for example, while the grid reloads) leaves ResultText and
                    // resultFillerMetal untouched.
                    if (value != null)
                    {
                        this.ResultText = this.CreateFillerMetalText(value);
                        this.resultFillerMetal = value;
                                          
                    }
                    this.OnPropertyChanged("SelectedItemListView");
                }
            }
        }

        /// <summary>
        /// Joins Reference, Name and Number in that fixed order, each only if its flag is set,
        /// separated by single spaces. Example: with UseReference and UseNumber set, Reference "R1"
        /// and Number "42" give "R1 42". A null metal, or no flag set, gives "".
        /// </summary>
        private string CreateFillerMetalText(FillerMetal metal)
        {
            if (metal == null)
            {
                return "";
            }
            StringBuilder sb = new StringBuilder();
            bool first = true;

            if (this.UseReference)
            {
                if (!first)
                {
                    sb.Append(' ');
                }

                sb.Append(metal.Reference);

                first = false;

            }

            if (this.UseName)
            {
                if (!first)
                {
                    sb.Append(' ');
                }

                sb.Append(metal.Name);

                first = false;

            }

            if (this.UseNumber)
            {
                if (!first)
                {
                    sb.Append(' ');
                }

                sb.Append(metal.Number);

                first = false;

            }

            return sb.ToString();
        }



    }
}
