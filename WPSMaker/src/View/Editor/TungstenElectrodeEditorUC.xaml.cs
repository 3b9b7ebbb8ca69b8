/*
 * Lets the user pick a tungsten electrode type from a ComboBox of twelve fixed entries, each with
 * a symbol, a localized oxide description, colour brushes and a colour name. On construction the
 * list is built, and the entry whose symbol equals the parameter's NativeFirstValue is
 * preselected. Changes to the SelectedText dependency property push the chosen symbol, or free
 * text when nothing is selected, back into NativeFirstValue and then raise a change of Value.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using WPSCommon.Util.Localization;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
    public partial class TungstenElectrodeEditorUC : EditorBaseUC
    {

        /// <summary>
        /// The list the combo box items come from. InitItemsSource assigns a new list here, and
        /// OnSelectedTextChanged indexes it by the combo box's SelectedIndex, so the combo box must
        /// show the items in this list's order.
        /// </summary>
        public List<ElectrodeItem> ItemsSource
        {
            get { return (List<ElectrodeItem>)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(List<ElectrodeItem>), typeof(TungstenElectrodeEditorUC));

        public ParameterVM ParameterVM
        {
            get { return (ParameterVM)GetValue(ParameterVMProperty); }
            set { SetValue(ParameterVMProperty, value); }
        }

        public static readonly DependencyProperty ParameterVMProperty =
            DependencyProperty.Register("ParameterVM", typeof(ParameterVM), typeof(ProcessNumberEditorUC));

        public string SelectedText
        {
            get { return (string)GetValue(SelectedTextProperty); }
            set { SetValue(SelectedTextProperty, value); }
        }

        /// <summary>
        /// Every change runs OnSelectedTextChanged, which writes the choice into ParameterVM.
        /// </summary>
        public static readonly DependencyProperty SelectedTextProperty =
            DependencyProperty.Register("SelectedText", typeof(string), typeof(TungstenElectrodeEditorUC), new PropertyMetadata(OnSelectedTextChanged));

        /// <summary>
        /// ParameterVM must be set before InitItemsSource runs, because its preselection loop reads
        /// NativeFirstValue from it.
        /// </summary>
        public TungstenElectrodeEditorUC(ParameterVM parameterVM, FrameworkElement parent)
            : base(parent)
        {
            InitializeComponent();
            ParameterVM = parameterVM;
            InitItemsSource();
        }

        /// <summary>
        /// The descriptions are built when this method runs, from the localized word for tungsten
        /// plus the oxide share, so they use whatever localization DocumentLocalizer gives at that
        /// moment.
        /// </summary>
        public void InitItemsSource()
        {
            ItemsSource = new List<ElectrodeItem>();
            ItemsSource.Add(new ElectrodeItem("WP", "100% " + DocumentLocalizer.Instance.Localize("Tungsten"), Brushes.Green, Brushes.White, DocumentLocalizer.Instance.Localize("Green")));
            ItemsSource.Add(new ElectrodeItem("WCe 20", DocumentLocalizer.Instance.Localize("Tungsten") + " + 2% CeO2", Brushes.Gray, Brushes.White, DocumentLocalizer.Instance.Localize("Gray")));
            ItemsSource.Add(new ElectrodeItem("WLa 10", DocumentLocalizer.Instance.Localize("Tungsten") + " + 1% LaO2", Brushes.Black, Brushes.White, DocumentLocalizer.Instance.Localize("Black")));
            ItemsSource.Add(new ElectrodeItem("WLa 15", DocumentLocalizer.Instance.Localize("Tungsten") + " + 1,5% LaO2", Brushes.Gold, Brushes.Black, DocumentLocalizer.Instance.Localize("Gold")));
            ItemsSource.Add(new ElectrodeItem("WLa 20", DocumentLocalizer.Instance.Localize("Tungsten") + " + 2% LaO2", Brushes.Blue, Brushes.White, DocumentLocalizer.Instance.Localize("Blue")));
            ItemsSource.Add(new ElectrodeItem("WS 2", DocumentLocalizer.Instance.Localize("Tungsten") + " + " + DocumentLocalizer.Instance.Localize("MixedOxide"), Brushes.Turquoise, Brushes.Black, DocumentLocalizer.Instance.Localize("Turquoise")));
            ItemsSource.Add(new ElectrodeItem("WTh 10", DocumentLocalizer.Instance.Localize("Tungsten") + " + 1% ThO2", Brushes.Yellow, Brushes.Black, DocumentLocalizer.Instance.Localize("Yellow")));
            ItemsSource.Add(new ElectrodeItem("WTh 20", DocumentLocalizer.Instance.Localize("Tungsten") + " + 2% ThO2", Brushes.Red, Brushes.White, DocumentLocalizer.Instance.Localize("Red")));
            ItemsSource.Add(new ElectrodeItem("WTh 30", DocumentLocalizer.Instance.Localize("Tungsten") + " + 3% ThO2", Brushes.Violet, Brushes.Black, DocumentLocalizer.Instance.Localize("Violet")));
            ItemsSource.Add(new ElectrodeItem("WTh 40", DocumentLocalizer.Instance.Localize("Tungsten") + " + 4% ThO2", Brushes.Orange, Brushes.Black, DocumentLocalizer.Instance.Localize("Orange")));
            ItemsSource.Add(new ElectrodeItem("WZr 3", DocumentLocalizer.Instance.Localize("Tungsten") + " + 0,3% ZrO2", Brushes.Brown, Brushes.White, DocumentLocalizer.Instance.Localize("Brown")));
            ItemsSource.Add(new ElectrodeItem("WZr 8", DocumentLocalizer.Instance.Localize("Tungsten") + " + 0,8% ZrO2", Brushes.White, Brushes.Black, DocumentLocalizer.Instance.Localize("White")));

            // The loop keeps going after a match, so if a symbol appeared twice the last match
            // would be selected. If nothing matches, for example when NativeFirstValue is null,
            // nothing is selected. A value of "WLa 15" selects the fourth entry.
            foreach (ElectrodeItem item in ItemsSource)
            {
                if ((string)ParameterVM.NativeFirstValue == item.Symbol)
                {
                    CbxElectrodes.SelectedItem = item;
                }
            }
        }

        protected override void GetFocus()
        {
            // Focus goes to the electrode list itself; there is no caret to place.
            Keyboard.Focus(CbxElectrodes);
        }

        /// <summary>
        /// When an item is selected, the combo text is reset to that item's symbol, so a
        /// description or edited text never reaches the parameter, and NativeFirstValue is written
        /// only when it differs. When nothing is selected, the new SelectedText is stored as it was
        /// typed.
        /// </summary>
        private static void OnSelectedTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            TungstenElectrodeEditorUC editor = (TungstenElectrodeEditorUC)d;
            ComboBox cb = editor.CbxElectrodes;
            if (cb.SelectedIndex >= 0)
            {
                cb.Text = editor.ItemsSource[cb.SelectedIndex].Symbol;
                if ((string)editor.ParameterVM.NativeFirstValue != cb.Text)
                {
                    editor.ParameterVM.NativeFirstValue = cb.Text;
                }
            }
            else if (editor.ParameterVM.NativeFirstValue != e.NewValue)
            {
                editor.ParameterVM.NativeFirstValue = e.NewValue;
            }
            // Raised on every change, even when NativeFirstValue was left as it was, so anything
            // bound to Value is refreshed each time.
            editor.ParameterVM.RaisePropertyChanged("Value");
        }

        /// <summary>
        /// One entry of the electrode list. Symbol is the value that OnSelectedTextChanged writes
        /// to the parameter, and ColorName is the only property that can be changed after
        /// construction.
        /// </summary>
        public class ElectrodeItem
        {
            public Brush Color { get; private set; }

            public string ColorName { get; set; }

            public Brush FontColor { get; private set; }

            public string OxideAddition { get; private set; }

            public string Symbol { get; private set; }

            public ElectrodeItem(string symbol, string oxideAddition, Brush color, Brush fontColor, string colorName)
            {
                Symbol = symbol;
                OxideAddition = oxideAddition;
                Color = color;
                FontColor = fontColor;
                ColorName = colorName;
            }
        }
    }
}
