/*
 * Provides an attached property whose value names a dependency property of the element it is set
 * on. While that value is non-null, every key press on a UIElement pushes the named property's
 * binding back to its source. Setting the value subscribes to PreviewKeyDown, and clearing it to
 * null unsubscribes. The key handler reads the attached value again from the event source to find
 * which binding to update.
 */
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;

namespace WPSMaker.Util
{
    public static class InputBindingsManager
    {
        public static readonly DependencyProperty UpdatePropertySourceWhenAnyKeyPressedProperty =
          DependencyProperty.RegisterAttached("UpdatePropertySourceWhenAnyKeyPressed", typeof(DependencyProperty),
             typeof(InputBindingsManager), new PropertyMetadata(null, OnUpdatePropertySourceWhenAnyKeyPressedPropertyChanged));

        public static void SetUpdatePropertySourceWhenAnyKeyPressed(DependencyObject dp, DependencyProperty value)
        {
            dp.SetValue(UpdatePropertySourceWhenAnyKeyPressedProperty, value);
        }

        public static DependencyProperty GetUpdatePropertySourceAnyKeyPressed(DependencyObject dp)
        {
            return (DependencyProperty)dp.GetValue(UpdatePropertySourceWhenAnyKeyPressedProperty);
        }

        /// <summary>
        /// Removes the old handler before adding the new one, so switching between two non-null
        /// properties leaves exactly one subscription. Objects that are not UIElements are ignored.
        /// </summary>
        private static void OnUpdatePropertySourceWhenAnyKeyPressedPropertyChanged(DependencyObject dp, DependencyPropertyChangedEventArgs e)
        {
            var uiElement = dp as UIElement;
            if (uiElement == null)
            {
                return;
            }
            if (e.OldValue != null)
            {
                uiElement.PreviewKeyDown -= HandlePreviewKeyDown;
            }
            if (e.NewValue != null)
            {
                uiElement.PreviewKeyDown += HandlePreviewKeyDown;
            }
        }

        static void HandlePreviewKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // PreviewKeyDown fires before the key is applied to the element, so the value pushed
            // is the one present before this key press.
            DoUpdateSource(e.Source);
        }

        static void DoUpdateSource(object source)
        {
            // Reads the attached value from the element that raised the event; if that element
            // carries no value, nothing is updated.
            DependencyProperty property =
                GetUpdatePropertySourceAnyKeyPressed(source as DependencyObject);

            if (property == null)
            {
                return;
            }
            UIElement elt = source as UIElement;

            if (elt == null)
            {
                return;
            }

            // An unbound property gives a null expression and is skipped.
            BindingExpression binding = BindingOperations.GetBindingExpression(elt, property);

            if (binding != null)
            {
                binding.UpdateSource();
            }
        }
    }
}
