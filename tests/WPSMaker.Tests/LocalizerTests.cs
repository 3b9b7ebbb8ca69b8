/*
 * Tests lookups and reverse lookups in UILocalizer and DocumentLocalizer, using small dictionaries
 * written where the program loads its languages. ShippedDictionaryTests checks that the en-US
 * dictionary finds every name, label and unit text in the installed metadata.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using WPSCommon.Util.Localization;
using WPSCommon.Util.Serializing;
using Xunit;

namespace WPSMaker.Tests
{
    [Collection("Program")]
    public class LocalizerTests
    {
        /// <summary>
        /// Writes a dictionary where the program looks for it and loads it.
        /// </summary>
        private static void LoadLanguage(LocalizerBase localizer, string lang, Dictionary<string, string> entries)
        {
            // The dictionary file name is DICT_PATH plus the language code plus ".lang"; a made-up
            // code keeps it apart from real languages.
            string file = WPSCommon.Util.ResourceValues.Localization.DICT_PATH + lang + ".lang";
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
            // The entries are written with the same binary serializer the program reads, as a
            // SortedDictionary.
            Serializing.BinSerialize(file, new SortedDictionary<string, string>(entries));
            try
            {
                localizer.SetLanguage(lang);
            }
            finally
            {
                // The file is deleted even if SetLanguage fails. The tests query only after this
                // point, so the localizer must keep the loaded entries in memory.
                File.Delete(file);
            }
        }

        [Fact]
        public void UILocalizerLooksUpWithUIPrefix()
        {
            // LocalizeWithUIPrefix looks up "ui." plus the key. A missed lookup returns the
            // prefixed key and sets Status to NOT_FOUND. ReverseLocalize returns the full prefixed
            // key.
            LoadLanguage(UILocalizer.Instance, "xx-UI", new Dictionary<string, string> { { "ui.Save", "Sichern" } });
            Assert.Equal("Sichern", UILocalizer.Instance.LocalizeWithUIPrefix("Save"));
            Assert.Equal(L10nStatus.FOUND, UILocalizer.Instance.Status);
            Assert.Equal("ui.Missing", UILocalizer.Instance.LocalizeWithUIPrefix("Missing"));
            Assert.Equal(L10nStatus.NOT_FOUND, UILocalizer.Instance.Status);
            Assert.Equal("ui.Save", UILocalizer.Instance.ReverseLocalize("Sichern"));
        }

        [Fact]
        public void DocumentLocalizerKeepsHyphenMarksOnlyWhenAsked()
        {
            // "|" marks hyphenation points. Localize strips them and LocalizeWithHypenInfo keeps
            // them; ReverseLocalize matches the stripped text. An unknown key comes back
            // unchanged, bars included.
            LoadLanguage(DocumentLocalizer.Instance, "xx-DO", new Dictionary<string, string> { { "Remarks", "Be|mer|kun|gen" } });
            Assert.Equal("Bemerkungen", DocumentLocalizer.Instance.Localize("Remarks"));
            Assert.Equal("Be|mer|kun|gen", DocumentLocalizer.Instance.LocalizeWithHypenInfo("Remarks"));
            Assert.Equal("Remarks", DocumentLocalizer.Instance.ReverseLocalize("Bemerkungen"));
            Assert.Equal("a|b", DocumentLocalizer.Instance.Localize("a|b"));
        }
    }

    [Collection("Program")]
    public class ShippedDictionaryTests : InstalledProgram
    {
        /// <summary>
        /// The document shows the metadata's parameter, group and process names, custom labels and
        /// units through DocumentLocalizer; the thermal efficiency parameters are named by process
        /// numbers, which are looked up as they are.
        /// </summary>
        [Fact]
        public void EveryMetadataTextIsInTheShippedDictionary()
        {
            DocumentLocalizer.Instance.SetLanguage("en-US");
            XNamespace ns = "http://www.pelletia.de/wps-maker/metadata";
            var metadata = XDocument.Load(WPSCommon.Util.ResourceValues.Metadata.INSTALL_FILE_PATH).Root;
            // Name and ShortName attributes are taken from every element outside
            // ThermalEfficiencyMetadata. Default labels, default units and UnitPresents entries
            // are added, and empty and repeated texts are dropped.
            var texts = metadata.Descendants()
                .Where(e => !e.Ancestors(ns + "ThermalEfficiencyMetadata").Any())
                .SelectMany(e => new[] { (string)e.Attribute("Name"), (string)e.Attribute("ShortName") })
                .Concat(metadata.Descendants(ns + "DefaultCustomLabel").Select(e => e.Value))
                .Concat(metadata.Descendants(ns + "DefaultUnit").Select(e => e.Value))
                .Concat(metadata.Descendants(ns + "UnitPresents").Elements().Select(e => e.Value))
                .Where(text => !string.IsNullOrEmpty(text)).Distinct();

            // Localize is called only for the Status it leaves behind, read straight after each
            // call. On failure Assert.Empty lists every text that was not found.
            Assert.Empty(texts.Where(text =>
            {
                DocumentLocalizer.Instance.Localize(text);
                return DocumentLocalizer.Instance.Status == L10nStatus.NOT_FOUND;
            }));
        }
    }
}
