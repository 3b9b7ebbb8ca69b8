/*
 * A WPF window that shows a message, an optional icon and one button per label. It records which
 * button closed it as a zero-based index in Result. When localization is set, the title, the
 * message and every label are treated as keys and replaced through UILocalizer.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using WPSCommon.Util.Localization;

namespace WPSCommon.View.Dialogs
{
    /// <summary>
    /// Interaction logic for UniformMessageDialog.xaml
    /// </summary>
    public partial class UniformMessageDialog : Window
    {
        public UniformMessageDialog ( string message, string title, ImageSource iconSource, bool localization, params string[] buttonLabels )
        {
            InitializeComponent ();

            // -1 remains if the window is closed without pressing any button, for example from the
            // title bar.
            this.Result = -1;
            this.Title = title;

            this.Text.Text = message;

            // With a null icon, the image element is left as defined in XAML.
            if ( iconSource != null )
            {
                this.Image.Source = iconSource;
                this.Image.Width = 40;
                this.Image.Height = 40;
                this.Image.Margin = new Thickness ( 5.0 );
            }

            if ( localization )
            {
                this.Title = UILocalizer.Instance.LocalizeWithUIPrefix ( title );
                this.Text.Text = UILocalizer.Instance.LocalizeWithUIPrefix ( message );
            }

            // Buttons are added in the order of the labels and all share one click handler.
            foreach ( var buttonLabel in buttonLabels )
            {
                var b = new Button ();

                b.Content = buttonLabel;
                b.Click += b_Click;

                if ( localization )
                {
                    b.Content = UILocalizer.Instance.LocalizeWithUIPrefix ( buttonLabel );
                }

                this.ButtonPanel.Children.Add ( b );
            }
        }

        public int Result { get; private set; }

        private void b_Click ( object sender, RoutedEventArgs e )
        {
            // The index comes from the button's position in the panel. With labels "Save",
            // "DontSave", "Cancel", a click on "DontSave" gives 1.
            this.Result = this.ButtonPanel.Children.IndexOf ( ( Button ) sender );
            Close ();
        }
    }
}
