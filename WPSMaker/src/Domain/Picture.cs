/*
 * Wraps a bitmap for XML: the serializer writes and reads PictureByteArray as the "Source" element
 * and skips the Source property.
 */
using System.IO;
using System.Drawing;
using System.Xml.Serialization;
using System.ComponentModel;

namespace WPSMaker.Domain
{
    public class Picture
    {
        private Bitmap _source;

        [XmlElement("Source")]
        public byte[] PictureByteArray
        {
            // Every read encodes the bitmap again through its type converter and returns a new
            // array; a write decodes the bytes into a new Bitmap that replaces the old one.
            get { return (byte[])TypeDescriptor.GetConverter(typeof(Bitmap)).ConvertTo(_source, typeof(byte[])); }
            set { _source = new Bitmap(new MemoryStream(value)); }
        }

        [XmlIgnore]
        public Bitmap Source
        {
            get { return _source; }
            set { _source = value; }
        }

        public Picture(Bitmap bmp)
        {
            _source = bmp;
        }

        public Picture()
        {
        }
    }
}
