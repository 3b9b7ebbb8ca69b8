/*
 * Shows a labelled combo box of font sizes that edits one size shared by several parameter view
 * models, either their current values or their defaults.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

using WPSMaker.View.ViewModel;
namespace WPSMaker.View.Dialogs
{
    /// <summary>
    /// Interaction logic for FontSizeSelectorUC.xaml
    /// </summary>
    public partial class FontSizeSelectorUC : UserControl
    {
        public FontSizeSelectorUC(String Label, List<ParameterVM> parameterVMs, bool setDefaultValue = false)
        {
            
            InitializeComponent();
            this.TxbLabel.Text = Label;
            // Offers the whole sizes 4 to 20. The preselection comes from the first parameter
            // only, and its value must be a boxed double for the cast. A stored 12.0 selects item
            // 12, while 11.5 or 30 leaves nothing selected.
            for (int i = 4; i <= 20; i++)
            {
                this.ComboBox.Items.Add(i);
                object selectedValue = setDefaultValue? parameterVMs[0].NativeFirstDefaultValue : parameterVMs[0].NativeFirstValue;
                

                if ((double)selectedValue == i)
                {
                    ComboBox.SelectedItem = i;
                }
            }
            this.ComboBox.SelectionChanged += (s,e)=>{
                if (ComboBox.SelectedIndex != -1)
                {
                    foreach(ParameterVM parameterVM in parameterVMs){
                        // Items are boxed ints, so parsing their text yields, for example, 12.0.
                        // The same size is then written to every parameter in the list.
                        double selected = double.Parse(ComboBox.SelectedItem.ToString()); 
                        if (setDefaultValue)
                        {parameterVM.NativeFirstDefaultValue = selected;}
                        else
                        {parameterVM.NativeFirstValue = selected;}
                    }
                }
            };
        }
    }
}
