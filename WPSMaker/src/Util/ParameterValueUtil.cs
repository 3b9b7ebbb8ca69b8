/*
 * Converts parameter values between their stored list form and display text, choosing the format
 * from the metadata type string. GetParameterValue reads either the current values or the metadata
 * defaults, then renders numbers, intervals, localized strings, dates or positions.
 * SetParameterValue parses user text back into the same list and replaces its contents. When the
 * metadata marks an interval, numbers are written as "min - max", and that is the text form the
 * interval pattern accepts on the way back.
 */
namespace WPSMaker.Util
{
    using System;
    using WPSMaker.Domain;
    using System.Text.RegularExpressions;
    using System.Globalization;
    using System.Collections.Generic;
    using WPSCommon.Util.Localization;


    public static class ParameterValueUtil
    {
        /// <summary>
        /// Accepts an unsigned number with an optional comma or dot decimal part, optionally
        /// followed by a dash and a second number; for example "5 - 3,5" gives Min "5" and Max
        /// "3,5", while "-2" does not match.
        /// </summary>
        private const string INTERVAL_REGEX = @"^(?<Min>\d+[,\.]?\d*)\s*(-\s*(?<Max>\d+[,\.]?\d*))?$";


        #region Public methods

        /// <summary>
        /// Returns null when the chosen list is empty; deflt selects the metadata default values
        /// instead of the current ones.
        /// </summary>
        public static string GetParameterValue(Parameter parameter, bool deflt = false)
        {
            List<object> values = null;
            if (!deflt)
            {
                values = parameter.Values;
            }
            else
            {
                values = parameter.Metadata.DefaultValues;
            }

            if (values.Count > 0)
            {
                if (parameter.Metadata.Type == "Double" || parameter.Metadata.Type == "Integer")
                {
                    // A range is shown only when there are two differing values, so [3.5, 3.5] is
                    // rendered as the single "3.5".
                    if (parameter.Metadata.Interval && values.Count > 1 && !values[0].Equals(values[1]))
                    {
                        // The 0.## pattern keeps at most two decimals in the current culture, so
                        // [3.5, 5.0] becomes "3.5 - 5".
                        return string.Format("{0:0.##} - {1:0.##}", values[0], values[1]);
                    }
                    else
                    {
                        return string.Format("{0:0.##}", values[0]);
                    }
                }
                else if (parameter.Metadata.Type == "String")
                {
                    return DocumentLocalizer.Instance.Localize((string)values[0]);
                }
                else if (parameter.Metadata.Type == "Date")
                {
                    if (values[0] == null)
                    {
                        return null;
                    }
                    else
                    {
                        return ((DateTime)values[0]).ToShortDateString();
                    }
                }
                else if (parameter.Metadata.Type == "Position")
                {
                    string content = "";
                    // Each value is cast to string and joined with ", ", so a non-string item
                    // throws InvalidCastException.
                    foreach (string p in values)
                    {
                        if (content.Length > 0)
                        {
                            content += ", ";
                        }
                        content += p;
                    }

                    return content;
                }
                else
                {
                    if (values[0] == null)
                    {
                        return null;
                    }
                    else
                    {
                        return values[0].ToString();
                    }
                }
            }
            else
            {
                return null;
            }
        }



        /// <summary>
        /// Empty or whitespace text clears the list. For numbers and dates the text is parsed
        /// before the list is cleared, so a parse failure leaves the old values in place.
        /// </summary>
        public static void SetParameterValue(Parameter parameter, string newValue, bool deflt = false)
        {
            List<object> paramValues = null;
            if (!deflt)
            {
                paramValues = parameter.Values;
            }
            else
            {
                paramValues = parameter.Metadata.DefaultValues;
            }

            if (string.IsNullOrWhiteSpace(newValue))
            {
                paramValues.Clear();
            }
            else if (parameter.Metadata.Type == "Double" || parameter.Metadata.Type == "Integer")
            {
                try
                {
                    Regex r = new Regex(INTERVAL_REGEX);
                    Match m = r.Match(newValue);
                    if (m.Success)
                    {
                        object min = null;
                        object max = null;
                        string sMin = m.Groups["Min"].Value;
                        string sMax = m.Groups["Max"].Value;

                        // A single number fills both bounds, so "7" yields min 7 and max 7.
                        if (string.IsNullOrEmpty(sMax))
                        {
                            sMax = sMin;
                        }

                        if (parameter.Metadata.Type == "Double")
                        {
                            // Commas become dots so that both decimal separators parse under the
                            // invariant culture.
                            sMin = sMin.Replace(',', '.');
                            sMax = sMax.Replace(',', '.');

                            min = double.Parse(sMin, CultureInfo.InvariantCulture);
                            max = double.Parse(sMax, CultureInfo.InvariantCulture);

                            // Reversed bounds are swapped: "5 - 3,5" is stored as 3.5 then 5.
                            if ((double)max < (double)min)
                            {
                                var temp = (double)min;
                                min = (double)max;
                                max = temp;
                            }
                        }
                        else if (parameter.Metadata.Type == "Integer")
                        {
                            // Integers parse with the current culture, so text the pattern accepts
                            // with a decimal part, such as "3.5", throws FormatException here.
                            min = int.Parse(sMin);
                            max = int.Parse(sMax);

                            if ((int)max < (int)min)
                            {
                                var temp = (int)min;
                                min = (int)max;
                                max = temp;
                            }
                        }

                        paramValues.Clear();
                        paramValues.Add(min);
                        // Non-interval parameters keep only the lower bound, even if the text held
                        // a range.
                        if (parameter.Metadata.Interval)
                        {
                            paramValues.Add(max);
                        }
                    }
                    else
                    {
                        throw new FormatException("Regex: " + INTERVAL_REGEX + " did not match on " + newValue);
                    }
                }
                catch(ArgumentNullException e)
                {
                    throw e;
                }
                catch (FormatException e)
                {
                    throw e;
                }
                catch (OverflowException e)
                {
                    throw e;
                }
            }
            else if (parameter.Metadata.Type == "Date")
            {
                // Parsed with the current culture; an unparseable date throws FormatException
                // before the list is touched.
                DateTime date = DateTime.Parse(newValue);
                paramValues.Clear();
                paramValues.Add(date);
            }
            else
            {
                paramValues.Clear();
                // Every other type, String and Position included, is stored as one
                // reverse-localized string.
                paramValues.Add(DocumentLocalizer.Instance.ReverseLocalize(newValue));
            }
        }

        #endregion
    }
}
