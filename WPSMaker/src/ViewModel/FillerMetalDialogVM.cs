/*
 * Backs a dialog that picks a filler metal and turns it into the text stored in a welding
 * parameter. The constructor builds a two-level tree, manufacturers and then trade names, from
 * FillerMetalManager.Instance's filler metals. Selecting a tree node pushes its first filtered
 * item into the list selection, which rebuilds ResultText from the reference, name and number
 * switches. FilterText reruns the filter on every change. TerminateCmd is the closing step: it
 * writes ResultText back to the parameter and then sets or clears the brand name and manufacturer
 * parameters of the same welding process.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.ViewModel
{
    public class FillerMetalDialogVM : ViewModelBase
    {
        RelayCommand<object> _deleteFilterCmd;
        TreeNodeVM<FillerMetal> _fillerMetalsHierachy;
        TreeNodeVM<FillerMetal> _selectedItemHierarchy;
        FillerMetal _selectedItemList;
        RelayCommand<object> _terminateCmd;
        /// <summary>
        /// Holds the UseReference, UseName and UseNumber switches. The Use properties read and
        /// write it directly, so their values live in the settings object passed to the
        /// constructor, not in this view model.
        /// </summary>
        FillerMetalDialogSettings FillerMetalDialog;
        RelayCommand<string> filterCmd;

        string filterText;
        ParameterVM metalParameterVM;
        /// <summary>
        /// Last non-null item chosen in the list. Clearing the list selection leaves it as it was,
        /// and TerminateCmd compares it with ResultText to decide whether brand name and
        /// manufacturer may be copied.
        /// </summary>
        FillerMetal resultFillerMetal;
        string resultText;
        WeldingProcessVM weldingProcessVM;

        public FillerMetalDialogVM(ParameterVM metalParameterVM, WeldingProcessVM weldingProcessVM, FillerMetalDialogSettings fillerMetalDialogSettings)
        {
            this.metalParameterVM = metalParameterVM;
            this.weldingProcessVM = weldingProcessVM;
            FillerMetalDialog = fillerMetalDialogSettings;
            // The tree is built before any selection can happen, and the root's PropertyChanged
            // hook is attached in the same call.
            FillFillerMetalHierachy(FillerMetalManager.Instance.FillerMetals);
            // Starting from the stored value lets TerminateCmd see no change when the dialog is
            // closed without choosing or editing anything.
            ResultText = metalParameterVM.Value;
        }

        public ICommand DeleteFilterCmd
        {
            // Clearing goes through the FilterText setter, so the filter reruns with one empty
            // term; every string contains it, so everything shows again.
            get { return _deleteFilterCmd ?? (_deleteFilterCmd = new RelayCommand<object>(param => FilterText = "")); }
        }

        public TreeNodeVM<FillerMetal> FillerMetalsHierarchy
        {
            get { return _fillerMetalsHierachy; }
            set
            {
                if (_fillerMetalsHierachy != value)
                {
                    _fillerMetalsHierachy = value;
                    RaisePropertyChanged("FillerMetalsHierarchy");
                }
            }
        }

        public ICommand FilterCmd
        {
            get
            {
                return filterCmd
                       ?? (filterCmd = new RelayCommand<string>(filterString =>
                                                                    {
                                                                        // Splits on single spaces only. "ab  308" yields the
                                                                        // terms "ab", "" and "308", and the empty term
                                                                        // matches anything, so extra spaces do no harm.
                                                                        string[] searchItems = filterString.Split(' ');
                                                                        // The first predicate judges tree nodes and the
                                                                        // second judges single filler metals. Both require
                                                                        // every term to be found, ignoring case.
                                                                        FillerMetalsHierarchy.Filter(
                                                                            node =>
                                                                                {
                                                                                    bool isMatching = true;
                                                                                    foreach (string searchItem in
                                                                                        searchItems)
                                                                                    {
                                                                                        // A node whose ResultName is null skips the check
                                                                                        // and keeps isMatching true, so it always passes
                                                                                        // this predicate.
                                                                                        if (node.ResultName != null)
                                                                                        {
                                                                                            isMatching &=
                                                                                                node.SearchText.ToLower().
                                                                                                    Contains(
                                                                                                        searchItem.ToLower());
                                                                                        }
                                                                                    }
                                                                                    return isMatching;
                                                                                },
                                                                            element =>
                                                                                {
                                                                                    bool isMatching = true;
                                                                                    foreach (string searchItem in
                                                                                        searchItems)
                                                                                    {
                                                                                        // Example: identifier "AB 308L" with filter "ab 308"
                                                                                        // passes, because both terms are substrings of "ab
                                                                                        // 308l"; filter "ab 309" fails on its second term.
                                                                                        isMatching &=
                                                                                            element.FillerMetalIdentifier
                                                                                                .ToLower().Contains(
                                                                                                    searchItem.ToLower());
                                                                                    }
                                                                                    return isMatching;
                                                                                });
                                                                    }));
            }
        }

        public string FilterText
        {
            get { return filterText; }
            set
            {
                if (filterText != value)
                {
                    filterText = value;
                    // The filter runs before listeners hear of the change, so bound views already
                    // see the filtered tree when FilterText updates.
                    FilterCmd.Execute(filterText);
                    RaisePropertyChanged("FilterText");
                }
            }
        }

        public string ResultText
        {
            get { return resultText; }
            set
            {
                if (resultText != value)
                {
                    resultText = value;
                    RaisePropertyChanged("ResultText");
                }
            }
        }

        public TreeNodeVM<FillerMetal> SelectedItemHierarchy
        {
            get { return _selectedItemHierarchy; }
            set
            {
                if (_selectedItemHierarchy != value)
                {
                    _selectedItemHierarchy = value;
                    RaisePropertyChanged("SelectedItemHierarchy");
                    // Choosing a tree node selects the first item left by the filter, which sets
                    // ResultText and resultFillerMetal. A node with no matching items leaves the
                    // list selection unchanged.
                    if (_selectedItemHierarchy.FilteredMatchingItems.Count > 0)
                    {
                        SelectedItemListView = _selectedItemHierarchy.FilteredMatchingItems[0];
                    }
                }
            }
        }

        public FillerMetal SelectedItemListView
        {
            get { return _selectedItemList; }
            set
            {
                if (_selectedItemList != value)
                {
                    _selectedItemList = value;
                    // A null selection clears neither ResultText nor resultFillerMetal, so the
                    // last choice still applies when the dialog is closed.
                    if (value != null )
                    {
                        ResultText = CreateFillerMetalText(value);
                        resultFillerMetal = value;
                    }
                    RaisePropertyChanged("SelectedItemListView");
                }
            }
        }

        public ICommand TerminateCmd
        {
            get
            {
                return _terminateCmd
                       ?? (_terminateCmd = new RelayCommand<object>(param =>
                                                                        {
                                                                            // Brandname and Manufacturer are looked up by group
                                                                            // and parameter name in the welding process's
                                                                            // parameter groups each time the command runs.
                                                                            ParameterVM metalParameterVM = this.metalParameterVM;
                                                                            ParameterVM brandNameVM =
                                                                                ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName(
                                                                                    "FillerMetal", "Brandname",
                                                                                    weldingProcessVM.
                                                                                        ParameterGroupVMs);
                                                                            ParameterVM manufacturerVM =
                                                                                ModelTreeHelper.GetParameterVMbyParameterGroupNameAndParameterName(
                                                                                    "FillerMetal", "Manufacturer",
                                                                                    weldingProcessVM.
                                                                                        ParameterGroupVMs);

                                                                            // Opened and closed without a choice or an edit:
                                                                            // nothing changes.
                                                                            if (resultFillerMetal == null && resultText == metalParameterVM.Value)
                                                                            {
                                                                                return;
                                                                            }
                                                                            // From here on the parameter always takes
                                                                            // ResultText, whether it was generated or typed by
                                                                            // hand.
                                                                            metalParameterVM.Value = resultText;

                                                                            // With no chosen item both fields end up empty in
                                                                            // either branch. With a chosen item they are filled
                                                                            // only while the text still equals what the current
                                                                            // switches generate for it, so a hand-edited text
                                                                            // clears them.
                                                                            if (resultText ==
                                                                                CreateFillerMetalText(resultFillerMetal))
                                                                                // Felddraht wurde nicht geändert, Brandname und Manufacturer können eventuell genutzt werden
                                                                            {
                                                                                if (resultFillerMetal != null)
                                                                                {
                                                                                    brandNameVM.Value =
                                                                                        resultFillerMetal.TradeName;
                                                                                    manufacturerVM.Value =
                                                                                        resultFillerMetal.Manufacturer;
                                                                                }
                                                                                else
                                                                                {
                                                                                    brandNameVM.Value = "";
                                                                                    manufacturerVM.Value = "";
                                                                                }
                                                                            }
                                                                            else
                                                                            {
                                                                                brandNameVM.Value = "";
                                                                                manufacturerVM.Value = "";
                                                                            }
                                                                        }));
            }
        }

        public bool UseName
        {
            get { return FillerMetalDialog.UseName; }
            set
            {
                if (FillerMetalDialog.UseName != value)
                {
                    FillerMetalDialog.UseName = value;
                    // Each switch change regenerates ResultText from the current list item,
                    // overwriting any hand edit. With no item selected the text stays as it is.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateFillerMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseName");
                }
            }
        }

        public bool UseNumber
        {
            get { return FillerMetalDialog.UseNumber; }
            set
            {
                if (FillerMetalDialog.UseNumber != value)
                {
                    FillerMetalDialog.UseNumber = value;
                    // Same regeneration as for UseName.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateFillerMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseNumber");
                }
            }
        }

        public bool UseReference
        {
            get { return FillerMetalDialog.UseReference; }
            set
            {
                if (FillerMetalDialog.UseReference != value)
                {
                    FillerMetalDialog.UseReference = value;
                    // Same regeneration as for UseName.
                    if (SelectedItemListView != null)
                    {
                        ResultText = CreateFillerMetalText(SelectedItemListView);
                    }
                    RaisePropertyChanged("UseReference");
                }
            }
        }

        /// <summary>
        /// Joins the enabled parts with single spaces in the fixed order Reference, Name, Number,
        /// and isFirst keeps a leading space out. Example: Reference "R1", Name "N" and Number "7"
        /// with all switches on give "R1 N 7"; with UseName off they give "R1 7". A null metal, or
        /// all switches off, gives an empty string.
        /// </summary>
        string CreateFillerMetalText(FillerMetal metal)
        {
            if (metal == null)
            {
                return "";
            }
            else
            {
                var sBuilder = new StringBuilder();
                bool isFirst = true;

                if (UseReference)
                {
                    if (!isFirst)
                    {
                        sBuilder.Append(' ');
                    }
                    sBuilder.Append(metal.Reference);
                    isFirst = false;
                }
                if (UseName)
                {
                    if (!isFirst)
                    {
                        sBuilder.Append(' ');
                    }
                    sBuilder.Append(metal.Name);
                    isFirst = false;
                }
                if (UseNumber)
                {
                    if (!isFirst)
                    {
                        sBuilder.Append(' ');
                    }
                    sBuilder.Append(metal.Number);
                    isFirst = false;
                }

                return sBuilder.ToString();
            }
        }

        /// <summary>
        /// Attached to the root node in FillFillerMetalHierachy. It reacts only when the sending
        /// node reports IsSelected and is now selected, so deselection events are ignored.
        /// </summary>
        void FillerMetalsHierarchy_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            var node = (TreeNodeVM<FillerMetal>)sender;
            if (e.PropertyName == "IsSelected" && node.IsSelected)
            {
                SelectedItemHierarchy = node;
            }
        }

        void FillFillerMetalHierachy(IEnumerable<FillerMetal> fillerMetals)
        {
            // Level order sets the tree shape: manufacturers at the top, trade names beneath them.
            // The search texts feed FilterCmd's node predicate, and a trade name node's text
            // includes its manufacturer, so a term naming the manufacturer also matches the nodes
            // under it.
            var treeLevels = new TreeGenerator.TreeLevel<FillerMetal>[]
                                 {
                                     new TreeGenerator.TreeLevel<FillerMetal>
                                         {
                                             PropertyName = "Manufacturer",
                                             DescriptionGenerator = e => string.Empty,
                                             ResultNameGenerator = e => string.Empty,
                                             SearchTextGenerator = e => e.Manufacturer
                                         },
                                     new TreeGenerator.TreeLevel<FillerMetal>
                                         {
                                             PropertyName = "TradeName",
                                             DescriptionGenerator = e => string.Empty,
                                             ResultNameGenerator = e => string.Empty,
                                             SearchTextGenerator = e => string.Format("{0} {1}", e.Manufacturer, e.TradeName)
                                         },
                                 };

            var root = TreeGenerator.GenerateTree(fillerMetals, treeLevels, true);
            FillerMetalsHierarchy = new TreeNodeVM<FillerMetal>(root);
            FillerMetalsHierarchy.PropertyChanged += FillerMetalsHierarchy_PropertyChanged;
        }
    }
}
