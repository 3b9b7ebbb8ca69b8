/*
 * Turns the rows of a gas catalogue file into editable GasVM items and turns them back into rows.
 * The constructor requires exactly twelve fields per row and maps them by position. Save emits
 * twelve fields per item in the same positions, so loading and then saving without edits gives
 * back the same row values.
 */
using System;
using System.Collections.Generic;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class GasListVM : BaseListVM<GasVM>
    {
        #region Constructors and Destructors
        /// <summary>
        /// Each row has twelve columns: trade name, manufacturer, symbol, reference, designation,
        /// then the seven gas columns. Save writes them back in this order.
        /// </summary>
        public GasListVM(List<List<string>> dataRows)
        {
            // An empty source gets one blank GasVM, so Save then returns a single row of twelve
            // empty strings rather than an empty list.
            if (dataRows.Count == 0)
                this.List.Add(new GasVM());

            for (int i = 0; i < dataRows.Count; i++)
            {
                // A row of any other length aborts the whole construction. The message counts from
                // 1, so dataRows[2] is reported as line number 3.
                if (dataRows[i].Count != 12)
                    throw new FormatException("Line number " + (i + 1) + " is malformed.");

                this.List.Add(
                    new GasVM
                        {
                            GasTradeNameHeader = dataRows[i][0],
                            GasManufacturerHeader = dataRows[i][1],
                            GasSymbolHeader = dataRows[i][2],
                            GasReferenceHeader = dataRows[i][3],
                            GasDesignationHeader = dataRows[i][4],
                            GasCO2Header = dataRows[i][5],
                            GasO2Header = dataRows[i][6],
                            GasArHeader = dataRows[i][7],
                            GasHeHeader = dataRows[i][8],
                            GasH2Header = dataRows[i][9],
                            GasN2Header = dataRows[i][10],
                            GasNOHeader = dataRows[i][11]
                        });
            }
        }
        #endregion

        #region Public Methods and Operators
        public override List<List<string>> Save()
        {
            var returnList = new List<List<string>>();
            foreach (GasVM m in this.List)
            {
                var cells = new List<string>();
                // These Adds must stay in the order of the constructor's indices 0 to 11; swapping
                // two would silently move values into the wrong columns on the next load.
                cells.Add(m.GasTradeNameHeader);
                cells.Add(m.GasManufacturerHeader);
                cells.Add(m.GasSymbolHeader);
                cells.Add(m.GasReferenceHeader);
                cells.Add(m.GasDesignationHeader);
                cells.Add(m.GasCO2Header);
                cells.Add(m.GasO2Header);
                cells.Add(m.GasArHeader);
                cells.Add(m.GasHeHeader);
                cells.Add(m.GasH2Header);
                cells.Add(m.GasN2Header);
                cells.Add(m.GasNOHeader);
                returnList.Add(cells);
            }
            return returnList;
        }
        #endregion
    }
}
