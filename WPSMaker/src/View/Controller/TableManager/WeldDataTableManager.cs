/*
 * Builds the weld data block, a grid of 9 rows and 4 columns made of two label and value column
 * pairs. Init must run before Generate, because Init fills the parameter name list that Generate
 * walks. Names fill the left pair from top to bottom, then the right pair. Each parameter is
 * looked up in the weld data view model. Base metal parameters get a special value control that
 * also uses the document settings.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Logic;
using WPSMaker.Util;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.ViewModel;
using WPSMaker.Domain;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View.Controller.TableManager
{
    /// <summary>
    /// Welddata Table. To add new parameter go in the init and add the name of the element in the String list parameterNames
    /// </summary>
    public class WeldDataTableManager : TableManagerBase
    {
        /// <summary>
        /// Passed only to the base metal value controls.
        /// </summary>
        private DocumentSettings documentSettings;
        /// <summary>
        /// Stays null until Init runs. Generate reads its Count, so calling Generate before Init
        /// throws.
        /// </summary>
        private List<string> parameterNames;
        private WeldDataVM weldDataVM;

        public WeldDataTableManager(WeldDataVM weldDataVM, DocumentSettings documentSettings, PageLayoutSettings pageLayoutSettings,
            Dictionary<string, List<StyleInstruction>> styleSheet, bool isPrinting, bool useDarkFieldHighlightColor)
            : base(pageLayoutSettings, styleSheet, isPrinting, useDarkFieldHighlightColor)
        {
            this.weldDataVM = weldDataVM;
            this.documentSettings = documentSettings;
            NHeaderRows = 2;
        }

        public override Grid Generate(int fromRowIdx, int toRowIdx, int currentPageNr = 0, int totalPages = 0)
        {
            // The grid is addressed as [row, column], and column pairs (0,1) and (2,3) each hold a
            // label and a value.
            GridTableManager tableManager = new GridTableManager(pageLayoutSettings, new Grid(), 9, 4, 0, TableBorderType.FullGrid);

            int counter = 0;
            // nCols steps by 2 to the first column of each pair. With 9 rows and 2 pairs there are
            // 18 slots, exactly the 18 names in Init. A nineteenth name would be skipped.
            for (int nCols = 0; nCols < 4; nCols += 2)
            {
                for (int nRows = 0; nRows < 9; nRows++)
                {
                    // Worked example: "BaseMetal1" is index 12. The first pair takes indices 0 to
                    // 8, so index 12 lands in the second pair at row 12 - 9 = 3, with its label at
                    // [3, 2] and its value at [3, 3].
                    if (counter < parameterNames.Count)
                    {
                        ParameterVM parameterVM = getParameterVMforName(parameterNames[counter]);
                        counter++;

                        Cell cellDescr = new Cell(tableManager.Grid, styleSheet);
                        cellDescr.CellContent = new ParameterVMLabelTextUC(parameterVM, isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
                        cellDescr.StyleTags.Add("Designation");
                        cellDescr.ApplyStyleTags();
                        tableManager[nRows, nCols] = cellDescr;

                        Cell cellContent = new Cell(tableManager.Grid, styleSheet);
                        // The match is on NativeName of the found ParameterVM, not on the list
                        // entry.
                        if (parameterVM.NativeName == "BaseMetal1" || parameterVM.NativeName == "BaseMetal2")
                        {
                            // The second argument to this control is null here.
                            cellContent.CellContent = new ParameterVMGasMetalTextUC(parameterVM, null, documentSettings, isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
                        }
                        else
                        {
                            cellContent.CellContent = new ParameterVMValueTextUC(parameterVM, isPrinting, useDarkFieldHighlightColor, System.Windows.TextAlignment.Center);
                        }
                        cellContent.StyleTags.Add("Value");
                        cellContent.ApplyStyleTags();
                        tableManager[nRows, nCols + 1] = cellContent;
                    }
                }
            }
            tableManager.Grid.Margin = new System.Windows.Thickness(0, 0, 0, Table.VERTICAL_TABLE_MARGIN_THICKNESS);

            return tableManager.Grid;
        }

        public override void Init()
        {
            NSplittableRows = 0;
            // Nine content rows match the nine grid rows that each column pair fills.
            NContentRows = 9;

            parameterNames = new List<string>();
            parameterNames.Add("CustomTextField1");
            parameterNames.Add("CustomTextField2");
            parameterNames.Add("CustomTextField3");
            parameterNames.Add("WeldingProcess");
            parameterNames.Add("MaterialSeamType");
            parameterNames.Add("CustomTextField4");
            parameterNames.Add("CustomTextField5");
            parameterNames.Add("CustomTextField6");
            parameterNames.Add("CustomTextField7");
            parameterNames.Add("CustomTextField8");
            parameterNames.Add("PreparationCleaning");
            parameterNames.Add("RootPassPreperation");
            parameterNames.Add("BaseMetal1");
            parameterNames.Add("BaseMetal2");
            parameterNames.Add("PlateThickness");
            parameterNames.Add("OutsideDiameter");
            parameterNames.Add("PreheatTemperature");
            parameterNames.Add("IntermediatePassTemperature");

            InitDone();
        }

        private ParameterVM getParameterVMforName(string name)
        {
            return ModelTreeHelper.GetParameterVMForName(name, weldDataVM.ParameterVMs);
        }
    }
}
