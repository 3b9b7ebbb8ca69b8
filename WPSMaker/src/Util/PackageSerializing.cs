/*
 * Moves the document, its pictures and its drawings between model objects and named parts of an
 * open System.IO.Packaging package. Every method turns the part name into a part URI through
 * GetPartUri, so a name written by a Serialize method is found again by the matching Deserialize
 * method. Reading goes through OpenPart, which yields null for a missing part. Writing goes
 * through CreatePart, which makes a new compressed part of the given content type. The caller owns
 * the package and must open it for reading or writing as each call needs.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Packaging;
using WPSCommon.Util.Serializing;
using WPSMaker.Domain;
using WW.Cad.IO;
using WW.Cad.Model;

namespace WPSMaker.Util
{
    /// <summary>
    /// Reads and writes the parts of a .wpsx package: the document as XML, pictures as PNG and
    /// drawings as DXF. A part that is absent reads back as null; null is not written.
    /// </summary>
    public static class PackageSerializing
    {
        public static WpsDocument PackageDeserializeWpsDocument(Package package, string partName)
        {
            using (Stream stream = OpenPart(package, partName))
            {
                if (stream == null)
                {
                    // The document part is required, unlike the picture and drawing parts, so a
                    // package without it cannot be read at all.
                    throw new InvalidWpsDocumentException("The package has no part " + partName + ".", null);
                }
                return (WpsDocument)new CallbackXmlSerializer(typeof(WpsDocument)).Deserialize(stream);
            }
        }

        public static Bitmap PackageDeserializeBitmap(Package package, string partName)
        {
            using (Stream stream = OpenPart(package, partName))
            {
                if (stream == null)
                {
                    return null;
                }
                // A GDI+ Bitmap needs its source stream for its whole lifetime, so it gets a copy
                // that stays open.
                var memoryStream = new MemoryStream();
                stream.CopyTo(memoryStream);
                return new Bitmap(memoryStream);
            }
        }

        public static DxfModel PackageDeserializeDxf(Package package, string partName)
        {
            using (Stream stream = OpenPart(package, partName))
            {
                return stream == null ? null : CadReader.Read(stream);
            }
        }

        public static void PackageSerializeWpsDocument(Package package, string partName, WpsDocument wpsDocument)
        {
            using (Stream stream = CreatePart(package, partName, "text/xml"))
            {
                new CallbackXmlSerializer(typeof(WpsDocument)).Serialize(stream, wpsDocument);
            }
        }

        public static void PackageSerializeBitmap(Package package, string partName, Bitmap bitmap)
        {
            if (bitmap == null)
            {
                // Writing nothing leaves no part, which PackageDeserializeBitmap reads back as
                // null.
                return;
            }
            using (Stream stream = CreatePart(package, partName, "image/png"))
            {
                bitmap.Save(stream, ImageFormat.Png);
            }
        }

        public static void PackageSerializeDxf(Package package, string partName, DxfModel dxfModel)
        {
            if (dxfModel == null)
            {
                return;
            }
            using (Stream stream = CreatePart(package, partName, "application/dxf"))
            {
                DxfWriter.Write(stream, dxfModel);
            }
        }

        private static Uri GetPartUri(string partName)
        {
            // PackUriHelper.CreatePartUri makes the relative name absolute within the package,
            // e.g. "document.xml" becomes "/document.xml".
            return PackUriHelper.CreatePartUri(new Uri(partName, UriKind.Relative));
        }

        private static Stream OpenPart(Package package, string partName)
        {
            Uri partUri = GetPartUri(partName);
            // The part is opened read-only, so reading also works on a package opened only for
            // reading.
            return package.PartExists(partUri) ? package.GetPart(partUri).GetStream(FileMode.Open, FileAccess.Read) : null;
        }

        private static Stream CreatePart(Package package, string partName, string contentType)
        {
            // FileMode.Create gives an empty stream on the new part; a part of the same name must
            // not exist yet, because Package.CreatePart refuses duplicates.
            return package.CreatePart(GetPartUri(partName), contentType, CompressionOption.Normal).GetStream(FileMode.Create, FileAccess.Write);
        }
    }
}
