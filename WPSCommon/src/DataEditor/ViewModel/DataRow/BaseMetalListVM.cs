/*
 * Converts a table of string rows into a list of editable base-metal row objects and back. The
 * constructor reads each five-cell row by position into a BaseMetalVM. Save writes the same five
 * properties out in the same order, so loading and then saving returns rows in the original column
 * layout.
 */
using System;
using System.Collections.Generic;
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class BaseMetalListVM : BaseListVM<BaseMetalVM>
    {
        #region Constructors and Destructors
        public BaseMetalListVM(List<List<string>> dataRows)
        {
            // An empty source still gets one blank row so the table has something to edit.
            if (dataRows.Count == 0)
                this.List.Add(new BaseMetalVM());

            for (int i = 0; i < dataRows.Count; i++)
            {
                // Every row must have exactly five cells; the message counts from one, so a
                // four-cell third row (i = 2) reports "Line number 3 is malformed."
                if (dataRows[i].Count != 5)
                    throw new FormatException("Line number " + (i + 1) + " is malformed.");

                this.List.Add(
                    new BaseMetalVM
                        {
                            BaseMetalGroupHeader = dataRows[i][0], 
                            BaseMetalReferenceHeader = dataRows[i][1], 
                            BaseMetalNameHeader = dataRows[i][2],
							BaseMetalNumberHeader = dataRows[i][3],
                            BaseMetalMaterialHeader = dataRows[i][4]
                        });
            }
        }
        #endregion

        #region Public Methods and Operators
        /// <summary>
        /// Produces one five-cell list per row, in the constructor's column order; a blank row
        /// added for an empty source saves as five empty strings.
        /// </summary>
        public override List<List<string>> Save()
        {
            var returnList = new List<List<string>>();
            foreach (BaseMetalVM m in this.List)
            {
                var cells = new List<string>();
				cells.Add(m.BaseMetalGroupHeader);
				cells.Add(m.BaseMetalReferenceHeader);
				cells.Add(m.BaseMetalNameHeader);
				cells.Add(m.BaseMetalNumberHeader);
				cells.Add(m.BaseMetalMaterialHeader);
                returnList.Add(cells);
            }
            return returnList;
        }
        #endregion
    }
}
