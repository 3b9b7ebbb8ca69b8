/*
 * Translates invariant text keys into the current language and back. SetLanguage sets the thread
 * culture, loads a binary-serialized key-to-text dictionary from DICT_PATH + lang + ".lang" and
 * builds a reverse map from the displayed text to keys. Localize and ReverseLocalize then look
 * strings up in those maps and return the input unchanged when nothing is found. The class also
 * lists the available languages from the dictionary files, picks language-specific variants of a
 * file, and maps the language to a name through GetCadEditorXLanguge.
 */
using WPSCommon.Util.ResourceValues;
using WPSCommon.Util.Serializing;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;

namespace WPSCommon.Util.Localization
{
    public abstract class LocalizerBase
    {
        /// <summary>
        /// Culture name to language name; a language not listed here, or none set, gives "English".
        /// </summary>
        private static Dictionary<string, string> cadEditorXLangMap = new Dictionary<string, string>
                                                                          {
                                                                              {"bs-BS", "English"},
                                                                              {"cs-CZ", "Czech"},
                                                                              {"de-DE", "Deutsch"},
                                                                              {"en-US", "English"},
                                                                              {"es-ES", "Spanish"},
                                                                              {"fi-FI", "Finnish"},
                                                                              {"fr-FR", "French"},
                                                                              {"hr-HR", "HRVATSKI"},
                                                                              {"hu-HU", "Hungarian"},
                                                                              {"it-IT", "Italiano"},
                                                                              {"pt-PT", "Portuguese (Portugal)"},
                                                                              {"ro-RO", "Romanian"},
                                                                              {"ru-RU", "Russian"},
                                                                              {"sk-SK", "Slovak"},
                                                                              {"sv-SV", "Svenska"},
                                                                              {"tr-TR", "Turkish"},
                                                                              {"zh-CN", "Traditional Chinese"}
                                                                          };

        /// <summary>
        /// Key to localized text; values may contain '|' marks, which SetLanguage strips for the
        /// reverse map.
        /// </summary>
        protected SortedDictionary<string, string> dictionary;
        protected SortedDictionary<string, string> reverseDictionary;

        /// <summary>
        /// C'tor
        /// </summary>
        public LocalizerBase()
        {
            dictionary = new SortedDictionary<string, string>();
            reverseDictionary = new SortedDictionary<string, string>();
            // Starts as FOUND before any lookup has run.
            Status = L10nStatus.FOUND;
        }

        /// <summary>
        /// Null until SetLanguage has loaded a dictionary.
        /// </summary>
        public string Language { get; private set; }
        public L10nStatus Status { get; protected set; }

        public static IEnumerable<string> GetAvailableLanguages()
        {
            List<string> list = new List<string>();
            // Each .lang file names one language by its file name, e.g. "de-DE.lang" gives
            // "de-DE".
            foreach (string f in Directory.GetFiles(ResourceValues.Localization.DICT_PATH, "*.lang"))
            {
                string lang = Path.GetFileNameWithoutExtension(f);
                list.Add(lang);
            }
            return list;
        }

        /// <summary>
        /// Supposed that the invariantFile is given in english.
        /// Replaces the language token with the appropriate language token of the current UI language
        /// </summary>
        /// <param name="invariantFile"></param>
        /// <returns></returns>
        public string GetLocalizedFile(string invariantFile)
        {
            string directory = Path.GetDirectoryName(invariantFile);
            string fileName = Path.GetFileNameWithoutExtension(invariantFile);
            string extension = Path.GetExtension(invariantFile);

            // Candidates are all files in the same folder that have the same extension.
            IEnumerable<string> files = Directory.EnumerateFiles(directory, "*" + extension);

            List<string> langPrefixFiles = new List<string>();
            foreach (string file in files)
            {
                string name = Path.GetFileName(file);
                // Matches names of the form <name>.<xx-xx><ext>, e.g. "Samples.wpm" matches
                // "Samples.de-DE.wpm" with Lang "de-DE"; letter case is ignored in the match.
                string pattern = "^" + Regex.Escape(fileName) + @".(?<Lang>\w\w\-\w\w)" + Regex.Escape(extension) +
                                 "$";
                Match m = new Regex(pattern, RegexOptions.IgnoreCase).Match(name);

                if (m.Success)
                {
                    string mLang = m.Groups["Lang"].Value;
                    // This comparison is exact and case-sensitive, even though the regex ignored
                    // case. Language must already be set by SetLanguage, because it is
                    // dereferenced here.
                    if (mLang == Language)
                    {
                        return file;
                    }
                    // Otherwise a file whose first two letters match is kept as a fallback, e.g.
                    // "de-DE" when Language is "de-AT".
                    if (Language.StartsWith(mLang.Substring(0, 2)))
                    {
                        langPrefixFiles.Add(file);
                    }
                }
            }

            //try to find something with the same language prefix, e.g. langPrefixFiles = Samples.bsBS.wpm, Language=bsBA
            if (langPrefixFiles.Count > 0)
            {
                // The first fallback in enumeration order wins, and that order is not sorted.
                return langPrefixFiles[0];
            }

            // With no variant found, the given path is returned.
            return invariantFile;
        }

        public virtual string Localize(string invariant)
        {
            // Status reflects only the most recent call; a null key gives NOT_FOUND and returns
            // null.
            if (invariant != null && dictionary.ContainsKey(invariant))
            {
                Status = L10nStatus.FOUND;
                return dictionary[invariant];
            }
            Status = L10nStatus.NOT_FOUND;
            return invariant;
        }


        public void ReportStats()
        {
            foreach (string failure in Statistic.GetFailures())
            {
            }

            foreach (string orphan in Statistic.GetOrphans(dictionary))
            {
            }
        }

        public virtual string ReverseLocalize(string localized)
        {
            // Reverse lookups leave Status unchanged.
            if (localized != null && reverseDictionary.ContainsKey(localized))
                return reverseDictionary[localized];
            return localized;
        }


        public void SetLanguage(string lang)
        {
            // Both maps are emptied before loading, so no entries from the old language remain.
            dictionary.Clear();
            reverseDictionary.Clear();

            try
            {
                var newCulture = new CultureInfo(lang);

                // Only the calling thread's cultures are changed.
                Thread.CurrentThread.CurrentCulture = newCulture;
                Thread.CurrentThread.CurrentUICulture = newCulture;
            }
            catch (CultureNotFoundException)
            {
                // An unknown culture name falls back to en-US for the thread culture only; the
                // dictionary file for lang is still loaded.
                var newCulture = new CultureInfo("en-US");
                Thread.CurrentThread.CurrentCulture = newCulture;
                Thread.CurrentThread.CurrentUICulture = newCulture;
            }

            try
            {
                string dictFile = ResourceValues.Localization.DICT_PATH + lang + ".lang";
                dictionary = Serializing.Serializing.BinDeserialize<SortedDictionary<string, string>>(dictFile);
                // Language changes only after the dictionary has loaded.
                Language = lang;
            }
            catch (Exception e)
            {
                ErrorHandling.DisplayErrorMessage(
                    "Sorry, the language file could not be loaded. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.",
                    e, false);
                // Any failure to load the dictionary ends the process with exit code 1 once the
                // message is shown.
                Environment.Exit(1);
            }

            /*invert the dictionary*/
            foreach (var entry in dictionary)
            {
                // Marks are stripped so text is matched as displayed, e.g. "Base|metal" maps back
                // from "Basemetal". If two values clean to the same text, the later key in sorted
                // order wins.
                string cleanValue = entry.Value.Replace("|", "");
                reverseDictionary[cleanValue] = entry.Key;
            }
        }

        public string GetCadEditorXLanguge()
        {
            string language;
            // With no language set, the result is "English".
            if (Language != null && cadEditorXLangMap.TryGetValue(Language, out language))
            {
                return language;
            }

            return "English";
        }
    }
}
