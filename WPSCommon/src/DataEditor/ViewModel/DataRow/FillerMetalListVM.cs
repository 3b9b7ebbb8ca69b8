/*
 * Converts string rows into editable filler-metal row objects and back, with six cells per row.
 * The constructor maps cells by position and Save emits the same six properties in the same order.
 * Column order is defined only by these two methods and must be kept in step between them.
 */
using System;
using System.Collections.Generic;
using WPSCommon.Util;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class FillerMetalListVM : BaseListVM<FillerMetalVM>
    {
        #region Constructors and Destructors
        public FillerMetalListVM(List<List<string>> dataRows)
        {
            // An empty source yields one blank row to edit.
            if (dataRows.Count == 0)
                this.List.Add(new FillerMetalVM());

            for (int i = 0; i < dataRows.Count; i++)
            {
                if (dataRows[i].Count != 6)
                    throw new FormatException("Line number " + (i + 1) + " is malformed.");

                this.List.Add(
                    new FillerMetalVM
                        {
                            FillerMetalManufacturerHeader = dataRows[i][0], 
							FillerMetalTradeNameHeader = dataRows[i][1], 
							FillerMetalReferenceHeader = dataRows[i][2], 
                            FillerMetalNameHeader = dataRows[i][3], 
                            FillerMetalNumberHeader = dataRows[i][4],
                            FillerMetalMaterialHeader = dataRows[i][5]
                        });
            }
        }
        #endregion

        #region Public Methods and Operators
        /// <summary>
        /// Order here is manufacturer, trade name, reference, name, number, material, matching the
        /// constructor's indices 0 to 5.
        /// </summary>
        public override List<List<string>> Save()
        {
            var returnList = new List<List<string>>();
            foreach (FillerMetalVM m in this.List)
            {
                var cells = new List<string>();
				cells.Add(m.FillerMetalManufacturerHeader);
				cells.Add(m.FillerMetalTradeNameHeader);
				cells.Add(m.FillerMetalReferenceHeader);
				cells.Add(m.FillerMetalNameHeader);
				cells.Add(m.FillerMetalNumberHeader);
				cells.Add(m.FillerMetalMaterialHeader);
                returnList.Add(cells);
            }
            return returnList;
        }
        #endregion
    }
}
