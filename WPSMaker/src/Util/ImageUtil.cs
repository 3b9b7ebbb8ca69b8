/*
 * Converts images between WPF bitmaps, GDI+ bitmaps and Base64 PNG text, and loads images from
 * disk. Each static method stands alone. The WPF-to-GDI+ path goes through an in-memory BMP
 * encoding. The reverse path goes through a GDI bitmap handle that is freed afterwards. A null
 * input to either bitmap converter, or a missing file, yields null rather than an exception.
 */
using System;
using System.Linq;
using System.Windows.Media.Imaging;
using System.Windows;
using System.Drawing;
using System.Windows.Interop;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;

namespace WPSMaker.Util
{
    public class ImageUtil
    {
        [DllImport("gdi32.dll")]
        static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// Returns null when the file does not exist, so callers must check the result.
        /// </summary>
        public static BitmapImage LoadBitmapImage(string filename)
        {
            if (File.Exists(filename))
            {
                BitmapImage bitmapImage = new BitmapImage();
                bitmapImage.BeginInit();
                // OnLoad decodes the whole file during EndInit, so the file is not held open
                // afterwards. IgnoreImageCache makes a later load of the same path read the
                // current file rather than a cached image.
                bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
                bitmapImage.CreateOptions = BitmapCreateOptions.IgnoreImageCache;
                bitmapImage.UriSource = new Uri(filename);
                bitmapImage.EndInit();
                return bitmapImage;
            }

            return null;
        }

        public static Bitmap ConvertToBitmap(BitmapImage bitmapImage)
        {
            if (bitmapImage != null)
            {
                using (MemoryStream outStream = new MemoryStream())
                {
                    // Encoding to BMP in memory produces a stream that the GDI+ Bitmap constructor
                    // can read.
                    BitmapEncoder enc = new BmpBitmapEncoder();
                    enc.Frames.Add(BitmapFrame.Create(bitmapImage));
                    enc.Save(outStream);
                    System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap(outStream);
                    // Copies the decoded bitmap so the result no longer depends on the stream,
                    // which the using block disposes on return.
                    return new Bitmap(bitmap);
                }
            }
            else
            {
                return null;
            }
        }

        public static BitmapSource ConvertFromBitmap(Bitmap bitmap)
        {

            if (bitmap != null)
            {
                // GetHbitmap creates a GDI handle, released once the BitmapSource holds a copy.
                IntPtr hBitmap = bitmap.GetHbitmap();
                try
                {
                    // Int32Rect.Empty takes the whole bitmap, and empty size options keep its
                    // original dimensions.
                    return Imaging.CreateBitmapSourceFromHBitmap(
                                  hBitmap,
                                  IntPtr.Zero,
                                  Int32Rect.Empty,
                                  BitmapSizeOptions.FromEmptyOptions());
                }
                finally
                {
                    DeleteObject(hBitmap);
                }
            }
            return null;
        }

        public static string ConvertBitmapToBase64String(Bitmap bmp)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                // PNG keeps the pixels lossless; ConvertBase64StringToBitmap reverses this
                // encoding.
                bmp.Save(ms, ImageFormat.Png);
                byte[] arr = ms.ToArray();
                return Convert.ToBase64String(arr);
            }
        }

        /// <summary>
        /// Throws FormatException when the text is not valid Base64. The stream stays undisposed,
        /// since a GDI+ Bitmap built from a stream needs that stream open for the bitmap's
        /// lifetime.
        /// </summary>
        public static Bitmap ConvertBase64StringToBitmap(string str)
        {
            byte[] data = System.Convert.FromBase64String(str);
            MemoryStream ms = new MemoryStream(data, 0, data.Length);
            ms.Write(data, 0, data.Length);

            return new Bitmap(ms);
        }
    }
}
