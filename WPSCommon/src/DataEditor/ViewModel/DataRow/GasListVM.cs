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
            if (dataRows.Count == 0)
                this.List.Add(new GasVM());

            for (int i = 0; i < dataRows.Count; i++)
            {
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
                var t = new List<string>();
                t.Add(m.GasTradeNameHeader);
                t.Add(m.GasManufacturerHeader);
                t.Add(m.GasSymbolHeader);
                t.Add(m.GasReferenceHeader);
                t.Add(m.GasDesignationHeader);
                t.Add(m.GasCO2Header);
                t.Add(m.GasO2Header);
                t.Add(m.GasArHeader);
                t.Add(m.GasHeHeader);
                t.Add(m.GasH2Header);
                t.Add(m.GasN2Header);
                t.Add(m.GasNOHeader);
                returnList.Add(t);
            }
            return returnList;
        }
        #endregion
    }
}
