/*
 * Converts between a list of cell strings and one semicolon-separated text line. ComposeLine
 * quotes any cell that holds the separator, the comment sign, a quote or a newline, so
 * DecomposeLine, which reads through TextFieldParser set to the same separator, comment token and
 * quoting, can split the line back into the same cells. IsEmpty treats a line as empty when
 * decomposing it gives no cells.
 */
using Microsoft.VisualBasic.FileIO;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace WPSCommon.Util
{
    public static class CSVParsing
    {
        public const string COMMENT = "#";
        public const string SEPERATOR = ";";

        /* Static functions */

        public static string ComposeLine ( List<string> cells )
        {
            var line = new StringBuilder ();
            var first = true;

            foreach ( var cell in cells )
            {
                var cellString = "";
                var quotes = false;

                // Every cell must be non-null, because Contains is called on it. Example: ["a",
                // "b;c", "say \"hi\""] becomes a;"b;c";"say ""hi""".
                if ( cell.Contains ( SEPERATOR ) || cell.Contains ( COMMENT ) || cell.Contains ( '"' ) || cell.Contains ( '\n' ) )
                {
                    quotes = true;
                }

                if ( quotes )
                {
                    // Quotes inside a cell are doubled so the parser reads them as literal quotes
                    // rather than as the end of the field.
                    cellString = "\"" + cell.Replace ( "\"", "\"\"" ) + "\"";
                }
                else
                {
                    cellString = cell;
                }

                // The separator goes before each cell except the first, so there is none at the
                // start or end of the line.
                if ( first )
                {
                    line.Append ( cellString );
                    first = false;
                }
                else
                {
                    line.Append ( SEPERATOR );
                    line.Append ( cellString );
                }
            }

            return line.ToString ();
        }

        public static List<string> DecomposeLine ( string line )
        {
            using ( TextFieldParser tfp = new TextFieldParser ( new StringReader ( line ) ) )
            {
                tfp.TextFieldType = FieldType.Delimited;
                tfp.Delimiters = new string[] { SEPERATOR };
                tfp.CommentTokens = new string[] { COMMENT };
                // Whitespace around unquoted fields is trimmed when reading, so leading or
                // trailing spaces in such a cell are lost after a round trip.
                tfp.TrimWhiteSpace = true;
                tfp.HasFieldsEnclosedInQuotes = true;

                // A blank line gives EndOfData true and therefore an empty list.
                if ( !tfp.EndOfData )
                {
                    try
                    {
                        return tfp.ReadFields ().ToList ();
                    }
                    catch ( MalformedLineException )
                    {
                        //Malformed Line -> return an empty list
                    }
                }

                return new List<string> ();
            }
        }

        /// <summary>
        /// True for blank lines and also for malformed lines, because both make DecomposeLine
        /// return an empty list.
        /// </summary>
        public static bool IsEmpty ( string line )
        {
            return DecomposeLine ( line ).Count == 0;
        }
    }
}
