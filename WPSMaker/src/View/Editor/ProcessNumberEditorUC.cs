/*
 * Inline editor that offers each welding process from MetadataManager in a list and applies the
 * chosen one to a layer. The constructor fills ItemsSource and preselects the item that matches
 * the layer's current process. Each later change of SelectedItem goes through
 * OnSelectedItemChanged, which calls WpsDocumentLogic only when the chosen number differs from the
 * layer's process, and then tells the document actions that the process changed. Any exception
 * there shows an error message and ends the application.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using WPSCommon.Util.Localization;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.ViewModel;
using System;

namespace WPSMaker.View.Editor
{
    /// <summary>
    /// Interaction-UserControl shown when the use wishes to open an editor window for a parameter with a drop-down list of a fixed set of options.
    /// </summary>
    public partial class ProcessNumberEditorUC : EditorBaseUC
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(List<ProcessItem>), typeof(ProcessNumberEditorUC));

        public static readonly DependencyProperty LayerVMProperty =
            DependencyProperty.Register("LayerVM", typeof(LayerVM), typeof(ProcessNumberEditorUC));

        public static readonly DependencyProperty SelectedItemProperty =
            DependencyProperty.Register("SelectedItem", typeof(ProcessItem), typeof(ProcessNumberEditorUC), new PropertyMetadata(OnSelectedItemChanged));

        private IWpsDocumentActions wpsDocAction;

        public ProcessNumberEditorUC(LayerVM layerVM, FrameworkElement parent, IWpsDocumentActions wpsDocAction)
            : base(parent)
        {
            InitializeComponent();
            // LayerVM must be set before the loop, because assigning SelectedItem below runs
            // OnSelectedItemChanged, which reads it.
            LayerVM = layerVM;
            this.wpsDocAction = wpsDocAction;
            ItemsSource = new List<ProcessItem>();
            foreach (var itemMetaData in MetadataManager.Instance.Data.WeldingProcessMetadatas)
            {
                var processItem = new ProcessItem(itemMetaData.Number, itemMetaData.Name); 
                ItemsSource.Add(processItem);  
                // The preselection leaves the layer unchanged, because its number equals the
                // layer's current one and the change handler skips the update. With no process on
                // the layer nothing is selected; if several entries share the number, the last one
                // stays selected.
                if (layerVM.WeldingProcessVM != null && layerVM.WeldingProcessVM.Number == itemMetaData.Number)
                {
                    SelectedItem = processItem;
                }
            }             
        }
        
        public List<ProcessItem> ItemsSource
        {
            get { return (List<ProcessItem>)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public LayerVM LayerVM
        {
            get { return (LayerVM)GetValue(LayerVMProperty); }
            set { SetValue(LayerVMProperty, value); }
        }

        public ProcessItem SelectedItem
        {
            get { return (ProcessItem)GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }
        /// <summary>
        /// Get focus, without opening an overlay.
        /// </summary>
        protected override void GetFocus()
        {            
            Keyboard.Focus(this.CbxProcesses);
        }

        private static void OnSelectedItemChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // A null selection is ignored and leaves the layer's process as it is.
            if (e.NewValue != null)
            {
                ProcessNumberEditorUC editor = (ProcessNumberEditorUC)d;
                // Example: the layer is on process "A" and the user picks item "B"; the numbers
                // differ, so the layer is updated and WeldingProcessChanged runs, while picking
                // "A" would change nothing.
                if (editor.LayerVM.WeldingProcessVM == null || 
                     editor.LayerVM.WeldingProcessVM.Number != ((ProcessItem)e.NewValue).Number)
                {                           
                    try                             
                    {
                        WpsDocumentLogic.SetWeldingProcessForLayer(editor.LayerVM.Layer, ((ProcessItem)e.NewValue).Number, editor.wpsDocAction);                       
                        if (e.NewValue != e.OldValue)
                        {
							// Changing the welding process may change the availability of menu items, so we need to adapt that.
                            editor.wpsDocAction.WeldingProcessChanged();
                        }
                    }
                    catch (Exception)
                    {
                        // Any exception from updating the layer or notifying the document actions
                        // shows this message and then ends the process with exit code 1.
                        ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                        System.Environment.Exit(1);
                    }
                }
            }
        }


        public class ProcessItem
        {
            private string name;
            public ProcessItem(string number, string name)
            {
                this.Number = number;               
                this.name = name;              
            }

            public string DisplayName
            {
                // Example: Number "1" and a name that DocumentLocalizer turns into "Text" give "1
                // Text"; the name is kept as a localization key until it is displayed.
                get { return this.Number + " " + DocumentLocalizer.Instance.Localize(this.name); }
            }

            public string Number { get; private set; }
        }
    }
}
