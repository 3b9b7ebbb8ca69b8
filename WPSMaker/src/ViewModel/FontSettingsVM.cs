/*
 * Keeps a set of document style font sizes in step with the font size pickers shown to the user.
 * Three pickers each drive a group of style parameters, found by style name, and a fourth drives
 * the dimensioning font size in the styling settings. Each picker starts from the current value of
 * the first parameter in its group. When the user changes a picker, its handler writes the new
 * size to every parameter in that group, or to the styling settings, and marks the document as
 * modified.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using WPSMaker.Util;

namespace WPSMaker.ViewModel
{
    public class FontSettingsVM : WPSCommon.Util.ViewModelBase
    {
        /// <summary>
        /// Each picker below is paired with the list of style parameters it controls; the
        /// dimensioning picker instead writes straight to stylingSettings.
        /// </summary>
        private FontSizeVM dimensioningFontSize;
        private FontSizeVM generalDataFontSize;
        private List<ParameterVM> generalDataFontSizes;
        private StyleSettingsVM styleSettingsVM;
        private StylingSettings stylingSettings;
        private FontSizeVM tableColumnHeaderFontSize;
        private List<ParameterVM> tableColumnHeaderFontSizes;
        private FontSizeVM tableContentFontSize;
        private List<ParameterVM> tableContentFontSizes;
        private IWpsDocumentActions wpsDocActions;

        /// <summary>
        /// InitComponents must run before RegisterEventHandlers, because the handlers attach to the
        /// FontSizeVM instances that InitComponents creates.
        /// </summary>
        public FontSettingsVM(StylingSettings stylingSettings, StyleSettingsVM styleSettingsVM, IWpsDocumentActions wpsDocActions)
        {
            this.stylingSettings = stylingSettings;
            this.styleSettingsVM = styleSettingsVM;
            this.wpsDocActions = wpsDocActions;

            InitComponents();
            RegisterEventHandlers();
        }

        public ObservableCollection<FontSizeVM> DefaultFontSizes { get; private set; }
        public ObservableCollection<FontSizeVM> DimensioningFontSizes { get; private set; }

        private void InitComponents()
        {
            // Table column header font size
            tableColumnHeaderFontSizes = new List<ParameterVM>();
            // Both header styles share one picker, so they always receive the same size once the
            // user changes it.
            tableColumnHeaderFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("TableHeader", "TextFontSize", styleSettingsVM));
            tableColumnHeaderFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("TableDescription", "TextFontSize", styleSettingsVM));

            // Table content font size
            tableContentFontSizes = new List<ParameterVM>();
            tableContentFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("TableContent", "TextFontSize", styleSettingsVM));
            tableContentFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("NestedTableContent", "TextFontSize", styleSettingsVM));
            tableContentFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("LeftAlignedTableContent", "TextFontSize", styleSettingsVM));

            // General data font size
            generalDataFontSizes = new List<ParameterVM>();
            generalDataFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("Value", "TextFontSize", styleSettingsVM));
            generalDataFontSizes.Add(ModelTreeHelper.GetStyleSettingParameterVMForName("Designation", "TextFontSize", styleSettingsVM));

            // Setup FontSizeVM
            tableColumnHeaderFontSize = new FontSizeVM("dlg.docSett.TableHeaderColumnHeader", (double)tableColumnHeaderFontSizes[0].NativeFirstValue);
            tableContentFontSize = new FontSizeVM("dlg.docSett.TableContent", (double)tableContentFontSizes[0].NativeFirstValue);
            generalDataFontSize = new FontSizeVM("dlg.docSett.GeneralData", (double)generalDataFontSizes[0].NativeFirstValue);

            dimensioningFontSize = new FontSizeVM("dlg.docSett.DimensioningFontSize", stylingSettings.DimensioningFontSize);

            DefaultFontSizes = new ObservableCollection<FontSizeVM>(new FontSizeVM[] { 
                tableColumnHeaderFontSize,
                tableContentFontSize,
                generalDataFontSize
            });

            DimensioningFontSizes = new ObservableCollection<FontSizeVM>(new FontSizeVM[] {
                dimensioningFontSize
            });
        }

        private void RegisterEventHandlers()
        {
            // The handler reacts to any property change of the picker, not only FontSize, and
            // copies the picker's current size to the whole group.
            tableColumnHeaderFontSize.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler((s, e) =>
            {
                SetFontSize(tableColumnHeaderFontSizes, tableColumnHeaderFontSize.FontSize);
            });

            tableContentFontSize.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler((s, e) => 
            {
                SetFontSize(tableContentFontSizes, tableContentFontSize.FontSize);
            });

            generalDataFontSize.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler((s, e) =>
            {
                SetFontSize(generalDataFontSizes, generalDataFontSize.FontSize);
            });

            dimensioningFontSize.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler((s, e) =>
            {
                // Dimensioning has no style parameter, so the value goes into the styling settings
                // object directly.
                stylingSettings.DimensioningFontSize = dimensioningFontSize.FontSize;
                wpsDocActions.MakeDirty();
            });
        }

        /// <summary>
        /// Assigns the same size to every parameter in the list and marks the document modified
        /// once, after the loop. An empty list still marks the document modified.
        /// </summary>
        private void SetFontSize(List<ParameterVM> parVMs, double fontSize)
        {
            foreach (ParameterVM parVM in parVMs)
            {
                parVM.NativeFirstValue = fontSize;
            }
            wpsDocActions.MakeDirty();
        }
    }
}
