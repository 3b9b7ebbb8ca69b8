/*
 * Converts images between Base64 text, GDI+ Bitmap and WPF BitmapImage or BitmapSource, and loads
 * WPF images from disk into memory. The Base64 pair round-trips through PNG, ConvertFromBitmap
 * goes through a GDI handle it frees itself, and ConvertToBitmap re-encodes through an in-memory
 * BMP. The WPF-side methods return null for null input or a missing file.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace WPSCommon.Util
{
    public class ImageUtil
    {
        /****************************************************************************/

        public static System.Drawing.Bitmap ConvertBase64StringToBitmap ( string str )
        {
            var imageBytes = Convert.FromBase64String ( str );
            using ( var ms = new MemoryStream ( imageBytes, 0, imageBytes.Length ) )
            {
                ms.Write ( imageBytes, 0, imageBytes.Length );
                using ( var streamBitmap = new System.Drawing.Bitmap ( ms ) )
                {
                    // GDI+ needs the source stream kept open for as long as a Bitmap made from it
                    // lives, so the image is copied into a new Bitmap before the stream and the
                    // first Bitmap are disposed.
                    return new System.Drawing.Bitmap ( streamBitmap );
                }
            }
        }

        /****************************************************************************/

        public static string ConvertBitmapToBase64String ( System.Drawing.Bitmap bmp )
        {
            using ( var ms = new MemoryStream () )
            {
                // Always PNG, whatever format the bitmap came from, so the string that
                // ConvertBase64StringToBitmap reads back keeps every pixel.
                bmp.Save ( ms, ImageFormat.Png );
                return Convert.ToBase64String ( ms.ToArray () );
            }
        }

        /****************************************************************************/

        /// <summary>
        /// Loads a bitmap image from disk and optimizes it for memory usage, 
        /// hence it disables the image cache. Return null the filename does not exist.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static BitmapImage LoadBitmapImage ( string filename )
        {
            if ( File.Exists ( filename ) )
            {
                var bmp = new BitmapImage ();
                bmp.BeginInit ();
                // OnLoad decodes the whole file at EndInit and releases it, so the file can be
                // overwritten afterwards. IgnoreImageCache makes a reload of a changed file decode
                // it anew instead of reusing a cached image.
                bmp.CacheOption = BitmapCacheOption.OnLoad;
                bmp.CreateOptions = BitmapCreateOptions.IgnoreImageCache;
                bmp.UriSource = new Uri ( filename );
                bmp.EndInit ();

                return bmp;
            }

            return null;
        }

        /****************************************************************************/

        [DllImport ( "gdi32.dll" )]
        [return: MarshalAs ( UnmanagedType.Bool )]
        private static extern bool DeleteObject ( IntPtr hObject );

        public static BitmapSource ConvertFromBitmap ( Bitmap bitmap )
        {
            if ( bitmap == null )
            {
                return null;
            }

            // GetHbitmap creates an unmanaged GDI object that the garbage collector doesn't track.
            // The finally block deletes it even when CreateBitmapSourceFromHBitmap throws; without
            // it each call would leak a GDI handle.
            var hBitmap = bitmap.GetHbitmap ();
            try
            {
                return Imaging.CreateBitmapSourceFromHBitmap (
                    hBitmap,
                    IntPtr.Zero,
                    Int32Rect.Empty,
                    BitmapSizeOptions.FromEmptyOptions ()
                );
            }
            finally
            {
                DeleteObject ( hBitmap );
            }
        }

        /****************************************************************************/

        public static Bitmap ConvertToBitmap ( BitmapImage bitmapImage )
        {
            Bitmap bitmap;

            if ( bitmapImage != null )
            {
                using ( var outStream = new MemoryStream () )
                {
                    BitmapEncoder enc = new BmpBitmapEncoder ();
                    enc.Frames.Add ( BitmapFrame.Create ( bitmapImage ) );
                    enc.Save ( outStream );
                    // The inner Bitmap depends on outStream, so it is copied into a new Bitmap
                    // before the using block disposes the stream.
                    bitmap = new Bitmap ( ( System.Drawing.Image ) new Bitmap ( outStream ) );
                }
            }
            else
            {
                return null;
            }

            return bitmap;
        }
    }
}
