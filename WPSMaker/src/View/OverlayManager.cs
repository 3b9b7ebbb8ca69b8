using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using WPSMaker.View.Editor;
using WPSMaker.ViewModel;

namespace WPSMaker.View
{
    /// <summary>
    /// Draws on the canvas that lies over the pages: the in-place editor of the page element being
    /// edited and the border that marks an editable element under the mouse.
    /// </summary>
    public static class OverlayManager
    {
        private static WpsMakerSettingsVM settings;
        private static Canvas canvas;
        private static bool editorHasFocus;

        /// <summary>
        /// Raised with a null sender when EditorHasFocus changes.
        /// </summary>
        public static event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// True while keyboard focus is inside an in-place editor.
        /// </summary>
        public static bool EditorHasFocus
        {
            get { return editorHasFocus; }
            set
            {
                if (editorHasFocus != value)
                {
                    editorHasFocus = value;
                    if (PropertyChanged != null)
                    {
                        PropertyChanged(null, new PropertyChangedEventArgs("EditorHasFocus"));
                    }
                }
            }
        }

        public static void Init(WpsMakerSettingsVM wpsMakerSettingsVM, Canvas overlayCanvas)
        {
            settings = wpsMakerSettingsVM;
            canvas = overlayCanvas;
        }

        public static void ClearCanvas()
        {
            if (canvas != null)
            {
                canvas.Children.Clear();
            }
        }

        /// <summary>
        /// Puts the editor over the page element, at least as large as the element, and gives it
        /// the keyboard focus. An element no longer shown (a rebuild replaced it) gets no editor.
        /// </summary>
        public static void DisplayEditor(FrameworkElement element, EditorBaseUC editor)
        {
            if (canvas == null || canvas.FindCommonVisualAncestor(element) == null)
            {
                return;
            }

            RemoveHighlights();

            Point position = element.TransformToVisual(canvas).Transform(new Point(0, 0));
            Canvas.SetLeft(editor, position.X);
            Canvas.SetTop(editor, position.Y);
            editor.MinWidth = element.ActualWidth;
            editor.MinHeight = element.ActualHeight;
            canvas.Children.Add(editor);
            editor.FocusEditor();
        }

        public static void RemoveEditor(EditorBaseUC editor)
        {
            if (canvas != null)
            {
                canvas.Children.Remove(editor);
            }
            EditorHasFocus = false;
        }

        /// <summary>
        /// Frames the element, if the user wants field borders on mouse contact.
        /// </summary>
        public static void DisplayHighlight(FrameworkElement element)
        {
            if (canvas == null || element == null || settings == null || !settings.DisplayFieldBorderOnMouseContact
                || canvas.FindCommonVisualAncestor(element) == null)
            {
                return;
            }

            RemoveHighlights();
            Point position = element.TransformToVisual(canvas).Transform(new Point(0, 0));
            Rectangle highlight = new Rectangle
            {
                Width = element.ActualWidth,
                Height = element.ActualHeight,
                Stroke = Brushes.SteelBlue,
                StrokeThickness = 1,
                IsHitTestVisible = false
            };
            Canvas.SetLeft(highlight, position.X);
            Canvas.SetTop(highlight, position.Y);
            canvas.Children.Add(highlight);
        }

        public static void RemoveHighlights()
        {
            if (canvas != null)
            {
                foreach (Rectangle highlight in canvas.Children.OfType<Rectangle>().ToList())
                {
                    canvas.Children.Remove(highlight);
                }
            }
        }
    }
}
