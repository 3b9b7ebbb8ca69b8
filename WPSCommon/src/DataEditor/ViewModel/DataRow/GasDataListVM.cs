/*
 * Converts string rows into editable gas-mixture row objects and back, ten cells per row. The
 * constructor reads a reference, a symbol, seven component cells (CO2, O2, Ar, He, H2, N2, NO) and
 * a Prozesse cell by position. Save writes them back in exactly that order.
 */
using System;
using System.Collections.Generic;
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class GasDataListVM : BaseListVM<GasDataVM>
    {
        #region Constructors and Destructors
        public GasDataListVM(List<List<string>> dataRows)
        {
            // An empty source yields one blank row to edit.
            if (dataRows.Count == 0)
                this.List.Add(new GasDataVM());

            for (int i = 0; i < dataRows.Count; i++)
            {
                // Exactly ten cells are required; a nine-cell row at i = 4 throws with "Line
                // number 5 is malformed." and the object is never constructed.
                if (dataRows[i].Count != 10)
                    throw new FormatException("Line number " + (i + 1) + " is malformed.");

                this.List.Add(
                    new GasDataVM
                        {
                            Reference = dataRows[i][0], 
                            Symbol = dataRows[i][1], 
                            CO2 = dataRows[i][2], 
                            O2 = dataRows[i][3], 
                            Ar = dataRows[i][4], 
                            He = dataRows[i][5], 
                            H2 = dataRows[i][6], 
                            N2 = dataRows[i][7], 
                            NO = dataRows[i][8],
                            Prozesse = dataRows[i][9]
                        });
            }
        }
        #endregion

        #region Public Methods and Operators
        /// <summary>
        /// Cells come out as the strings each row holds; the method does no parsing or checking of
        /// the component values.
        /// </summary>
        public override List<List<string>> Save()
        {
            var returnList = new List<List<string>>();
            foreach (GasDataVM m in this.List)
            {
                var cells = new List<string>();
                cells.Add(m.Reference);
                cells.Add(m.Symbol);
                cells.Add(m.CO2);
                cells.Add(m.O2);
                cells.Add(m.Ar);
                cells.Add(m.He);
                cells.Add(m.H2);
                cells.Add(m.N2);
                cells.Add(m.NO);
                cells.Add(m.Prozesse);
                returnList.Add(cells);
            }
            return returnList;
        }
        #endregion
    }
}
