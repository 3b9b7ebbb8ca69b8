/*
 * Describes one base metal by its group, reference, name and number, and joins these into one
 * identifier string separated by single spaces.
 */
using System;
using System.Windows;
using WPSMaker.Model;
namespace WPSMaker.Domain
{
    public class BaseMetal
    {
        public BaseMetalGroup BaseMetalGroup { get; set; }
        public string BaseMetalIdentifier
        {
        // BaseMetalGroup must be set before this is read. Null string parts format as empty text,
        // so the spaces around them remain.
        get { return String.Format("{0} {1} {2} {3}", BaseMetalGroup.FullGroupID, Reference, Name, Number); }
        }
        public string Material { get; set; }
        public string Name { get; set; }
        public string Number { get; set; }
        public string Reference { get; set; }
    }
}
