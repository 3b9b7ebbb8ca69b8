/*
 * Wraps a bitmap so XmlSerializer can store it. The Bitmap property is skipped, and
 * ImageSerialized carries the image as PNG bytes: encoded on each read, decoded back into a bitmap
 * on assignment.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Drawing;
using System.Xml.Serialization;
using WPSMaker.Util;
using System.IO;
using System.Drawing.Imaging;
namespace WPSMaker.Domain
{
    [Serializable()]
    public class ImageHolder
    {
        /// <summary>
        /// XmlSerializer needs this parameterless constructor to create the object.
        /// </summary>
        public ImageHolder()
        {
        }
        public ImageHolder(System.Drawing.Bitmap image)
        {
            Image = image;
        }
        [XmlIgnore]
        public System.Drawing.Bitmap Image { get; set; }
        public byte[] ImageSerialized {
            get
            {
                // Encodes anew on each read, so every call returns a fresh array. A null image
                // gives null.
                if (Image == null)
                {
                    return null;
                } else
                {
                    using (MemoryStream ms = new MemoryStream()) {
                        Image.Save(ms, ImageFormat.Png);
                        return ms.ToArray();
                   }
                }
            }
            set
            {
                // Null bytes clear the image. Any other value must hold data that the Bitmap
                // constructor can decode, or the assignment throws.
                if (value == null)
                {
                    Image = null;
                } else
                {
                    using (MemoryStream ms = new MemoryStream(value))
                    {
                        // The bitmap is copied, so it does not depend on the stream once that is disposed.
                        using (Bitmap loaded = new Bitmap(ms))
                        {
                            Image = new Bitmap(loaded);
                        }
                    }
                }
            }
        }
    }
}
