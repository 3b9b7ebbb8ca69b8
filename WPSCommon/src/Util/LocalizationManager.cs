/*
 * Holds the string tables for one chosen language and translates keys in both directions.
 * SetLanguage clears both tables and sets the current thread's culture. It then reads a
 * binary-serialized SortedDictionary from the language directory into the forward table and fills
 * the reverse table from it. Until SetLanguage succeeds, both tables are empty, so Localize and
 * ReverseLocalize return their input unchanged. If the file cannot be loaded, the process shows an
 * error and exits instead of running with a partial table.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Security;
using System.Threading;
using System.Linq;

namespace WPSCommon.Util
{
    /// <summary>
    /// Localization manager for language of system, english is default.
    /// </summary>
    public class LocalizationManager
    {
        /// <summary>
        /// Singleton of LocalizationManager.
        /// </summary>
        private static LocalizationManager _instance;

        /// <summary>
        /// Maps invariant keys such as "ui.tooltip.X" to translated text; SetLanguage replaces it
        /// with the deserialized file.
        /// </summary>
        private SortedDictionary<string, string> dictionary;
        /// <summary>
        /// Maps translated text back to its key; it is rebuilt from dictionary after each load.
        /// </summary>
        private SortedDictionary<string, string> reverseDictionary;

        /// <summary>
        /// Gets the single instance of the LocalizationManager class.
        /// </summary>
        public static LocalizationManager Instance
        {
            get
            {
                // The instance is created on first access and shared by every later caller.
                if (_instance == null)
                    _instance = new LocalizationManager();
                return _instance;
            }
        }

        /// <summary>
        /// Current language.
        /// </summary>
        public string Language { get; private set; }

        /// <summary>
        /// Initializes a new instance of the LocalizationManager class.
        /// </summary>
        public LocalizationManager()
        {
            this.dictionary = new SortedDictionary<string, string>();
            this.reverseDictionary = new SortedDictionary<string, string>();
        }

        /// <summary>
        /// Localize WpfControls or WpfWindows
        /// </summary>
        /// <param name="lang">String language</param> 
        public void SetLanguage(string lang)
        {
            // Clearing here means a failed load does not leave the previous language's reverse
            // entries behind.
            this.dictionary.Clear();
            this.reverseDictionary.Clear();

            try
            {
                CultureInfo cul = new CultureInfo(lang);
                Thread.CurrentThread.CurrentCulture = cul;
                Thread.CurrentThread.CurrentUICulture = cul;
            }
            catch (CultureNotFoundException)
            {
                CultureInfo cul = new CultureInfo("en-US");
                Thread.CurrentThread.CurrentCulture = cul;
                Thread.CurrentThread.CurrentUICulture = cul;
            }

            try
            {
                // A name such as "..\\x" or "a/b" is rejected. The FileNotFoundException it raises
                // is an IOException, so the catch below reports it and exits.
                if (lang.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                {
                    throw new FileNotFoundException("Language file not found: " + lang);
                }

                // For lang "de-DE", the file read is DICT_PATH + "de-DE.lang".
                string invariantLanguageFilename = ResourceValues.Localization.DICT_PATH + lang + ".lang";
                this.dictionary = Serializing.Serializing.BinDeserialize<SortedDictionary<string, string>>(invariantLanguageFilename);
                // Language is set only after the file has deserialized, so it always names the
                // table that is loaded.
                this.Language = lang;
            }
            catch (UnauthorizedAccessException ex)
            {
                ErrorHandling.DisplayErrorMessage(
                    "Sorry, the language file could not be loaded. Check your installation of WPS Maker. " +
                    "To prevent further errors, WPS Maker is closing now.", ex, false);
                Environment.Exit(1);
            }
            catch (IOException ex)
            {
                ErrorHandling.DisplayErrorMessage(
                    "Sorry, the language file could not be loaded. Check your installation of WPS Maker. " +
                    "To prevent further errors, WPS Maker is closing now.", ex, false);
                Environment.Exit(1);
            }
            catch (SecurityException ex)
            {
                ErrorHandling.DisplayErrorMessage(
                    "Sorry, the language file could not be loaded. Check your installation of WPS Maker. " +
                    "To prevent further errors, WPS Maker is closing now.", ex, false);
                Environment.Exit(1);
            }
            catch (SerializationException ex)
            {
                ErrorHandling.DisplayErrorMessage(
                    "Sorry, the language file could not be loaded. Check your installation of WPS Maker. " +
                    "To prevent further errors, WPS Maker is closing now.", ex, false);
                Environment.Exit(1);
            }

            // Keys are visited in ascending order, so when two keys share a translation the later
            // key wins. For example, "a"→"OK" and "b"→"OK" give "OK"→"b".
            foreach (var kvp in this.dictionary)
            {
                this.reverseDictionary[kvp.Value] = kvp.Key;
            }
        }

        /// <summary>
        /// Localize string with key.
        /// </summary>
        /// <param name="invariant">String toLocalize</param>
        /// <returns>Localized string</returns>
        public string Localize(string invariant)
        {
            // A null or unknown key is returned as is. UILocalizer relies on this when it compares
            // the result with the key to tell whether a tooltip was found.
            if (invariant != null && this.dictionary.ContainsKey(invariant))
            {
                return this.dictionary[invariant];
            }
            else
            {
                return invariant;
            }
        }

        /// <summary>
        /// Revers localize: get invariant string from localized string
        /// </summary>
        /// <param name="localized">String toLocalize</param>
        /// <returns>Localized string</returns>
        public string ReverseLocalize(string localized)
        {
            // Works like Localize: unknown or null text comes back unchanged.
            if (localized != null && this.reverseDictionary.ContainsKey(localized))
            {
                return this.reverseDictionary[localized];
            }
            else
            {
                return localized;
            }
        }

        /// <summary>
        /// Returns all possible languages existing for this program
        /// </summary>
        /// <returns>IEnumerable</returns>
        public static IEnumerable<string> GetAvailableLanguages()
        {
            var avaibleLanguages = new List<string>();
            // Each "*.lang" file in the dictionary directory counts as one language.
            var filePaths = Directory.GetFiles(ResourceValues.Localization.DICT_PATH, "*.lang");
            string language;

            foreach (var path in filePaths)
            {
                // "de-DE.lang" yields "de-DE", which is the form SetLanguage expects.
                language = Path.GetFileNameWithoutExtension(path);
                avaibleLanguages.Add(language);
            }

            return avaibleLanguages;
        }
    }
}
