/*
 * Collects import messages as a list of strings and joins them into one text, each entry followed
 * by a newline.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace WPSMaker.Logic.Import
{
    public class ImportLog : List<String>
    {
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            this.ForEach(e => {
                sb.Append(e + Environment.NewLine);
            });
            return sb.ToString();
        }
    }
}
