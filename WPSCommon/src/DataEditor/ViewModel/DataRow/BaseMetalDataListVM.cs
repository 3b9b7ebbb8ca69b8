/*
 * Converts between parsed CSV data rows and BaseMetalDataVM rows for the two-column base metal
 * file. The constructor rejects any row without exactly two cells, and Save writes each row back
 * as two cells in the same order, Group then TypeOfBaseMetal.
 */
using System;
using System.Collections.Generic;

namespace WPSCommon.DataEditor.ViewModel.DataRow
{
    public class BaseMetalDataListVM : BaseListVM<BaseMetalDataVM>
    {
        public BaseMetalDataListVM(List<List<string>> dataRows)
            : base()
        {
            // An empty file still gets one blank row to edit.
            if (dataRows.Count == 0)
            {
                List.Add(new BaseMetalDataVM());
            }
            for (int i = 0; i < dataRows.Count; i++)
            {
                if (dataRows[i].Count != 2)
                {
                    // The number counts data rows from 1, so it leaves out the header and any
                    // blank lines that LoadFile skipped before building dataRows.
                    throw new FormatException("Line number " + (i + 1) + " is malformed.");
                }

                // Rows added here are subscribed by the base class, so later edits to them set
                // IsDirty.
                List.Add(new BaseMetalDataVM()
                {
                    Group = dataRows[i][0],
                    TypeOfBaseMetal = dataRows[i][1]
                });
            }
        }

        public override List<List<string>> Save()
        {
            List<List<string>> dataRows = new List<List<string>>();

            // Every item in List is cast to BaseMetalDataVM, so all rows must be of that type.
            foreach (BaseMetalDataVM vm in List)
            {
                List<string> cells = new List<string>();
                cells.Add(vm.Group);
                cells.Add(vm.TypeOfBaseMetal);
                dataRows.Add(cells);
            }
            return dataRows;
        }
    }
}
