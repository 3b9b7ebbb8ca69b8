// Stand-in for PdfSharp.Xps.XpsModel.XpsDocument of the XPS-to-PDF converter library PdfSharp.Xps
// (not available here): it opens an XPS package and lists its fixed documents and their pages.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Xml.Linq;

namespace PdfSharp.Xps.XpsModel
{
    /// <summary>
    /// An XPS package read for conversion: the fixed documents of its document sequence, each as
    /// its list of fixed pages.
    /// </summary>
    public class XpsDocument
    {
        private const string FixedRepresentationRelationship = "http://schemas.microsoft.com/xps/2005/06/fixedrepresentation";

        private XpsDocument(Package package)
        {
            Package = package;
            Documents = new List<List<Uri>>();
        }

        internal Package Package { get; private set; }

        /// <summary>
        /// The part names of the fixed pages, one list per fixed document.
        /// </summary>
        internal List<List<Uri>> Documents { get; private set; }

        /// <summary>
        /// Reads the package from the start of the stream, wherever the stream stands.
        /// </summary>
        public static XpsDocument Open(Stream stream)
        {
            stream.Seek(0, SeekOrigin.Begin);
            XpsDocument document = new XpsDocument(Package.Open(stream, FileMode.Open, FileAccess.Read));

            PackageRelationship root = document.Package.GetRelationshipsByType(FixedRepresentationRelationship).FirstOrDefault();
            if (root == null)
            {
                throw new InvalidDataException("The package holds no fixed document sequence.");
            }
            Uri sequenceUri = PackUriHelper.ResolvePartUri(new Uri("/", UriKind.Relative), root.TargetUri);
            foreach (Uri documentUri in document.References(sequenceUri, "DocumentReference"))
            {
                document.Documents.Add(document.References(documentUri, "PageContent").ToList());
            }
            return document;
        }

        internal XElement ReadPart(Uri partUri)
        {
            using (Stream stream = Package.GetPart(partUri).GetStream(FileMode.Open, FileAccess.Read))
            {
                return XElement.Load(stream);
            }
        }

        internal byte[] ReadPartBytes(Uri partUri)
        {
            using (Stream stream = Package.GetPart(partUri).GetStream(FileMode.Open, FileAccess.Read))
            using (MemoryStream memory = new MemoryStream())
            {
                stream.CopyTo(memory);
                return memory.ToArray();
            }
        }

        internal static Uri Resolve(Uri partUri, string source)
        {
            return PackUriHelper.ResolvePartUri(partUri, new Uri(source, UriKind.Relative));
        }

        /// <summary>
        /// The parts that the elements of the given name in the part refer to by their Source.
        /// </summary>
        private IEnumerable<Uri> References(Uri partUri, string elementName)
        {
            return ReadPart(partUri).Descendants()
                .Where(e => e.Name.LocalName == elementName && e.Attribute("Source") != null)
                .Select(e => Resolve(partUri, (string)e.Attribute("Source")));
        }
    }
}
