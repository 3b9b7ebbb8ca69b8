using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using WPSMaker.Util;

namespace WPSMaker.View
{
    /// <summary>
    /// Shows the logo of the document head. A picture file dropped onto it becomes the logo.
    /// </summary>
    public partial class LogoUC : UserControl
    {
        public static readonly DependencyProperty LogoBitmapProperty =
            DependencyProperty.Register("LogoBitmap", typeof(Bitmap), typeof(LogoUC),
                new PropertyMetadata(null, (d, e) => ((LogoUC)d).LogoImage.Source = ImageUtil.ConvertFromBitmap((Bitmap)e.NewValue)));

        public LogoUC()
        {
            InitializeComponent();
        }

        public Bitmap LogoBitmap
        {
            get { return (Bitmap)GetValue(LogoBitmapProperty); }
            set { SetValue(LogoBitmapProperty, value); }
        }

        /// <summary>
        /// Only the first dropped file is read; one that is no picture is ignored.
        /// </summary>
        private void LogoUC_Drop(object sender, DragEventArgs e)
        {
            string[] files = e.Data.GetData(DataFormats.FileDrop) as string[];
            if (files == null || files.Length == 0)
            {
                return;
            }
            try
            {
                Bitmap bitmap = ImageUtil.ConvertToBitmap(ImageUtil.LoadBitmapImage(files[0]));
                if (bitmap != null)
                {
                    LogoBitmap = bitmap;
                }
            }
            catch (System.NotSupportedException)
            {
            }
            catch (System.IO.FileFormatException)
            {
            }
        }
    }
}
