/*
 * Base for inline editors shown in an overlay, deciding when an editor may close and where
 * keyboard focus goes afterwards. Closing runs through Disable, which removes the editor from
 * OverlayManager only when the subclass reports no validation errors, and otherwise pulls focus
 * back into it. Losing focus, Tab, Shift+Tab and Return all close via Disable. Escape first
 * restores old values and then removes the editor regardless of validation. Subclasses supply
 * GetFocus and may override HasValidationErrors and RestoreOldValues.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace WPSMaker.View.Editor
{
    public abstract class EditorBaseUC : UserControl
    {
        /// <summary>
        /// Set when FocusEditor is called before the control is loaded; the Loaded handler then
        /// applies the focus and clears the flag.
        /// </summary>
        private bool focusPending = false;

        public EditorBaseUC(FrameworkElement parent)
        {
            EditorParent = parent;
            this.Loaded += this.EditorBaseUC_Loaded;
            this.MouseLeave += this.EditorBaseUC_MouseLeave;
            this.IsKeyboardFocusWithinChanged += EditorBaseUC_IsKeyboardFocusWithinChanged;
            this.KeyDown += EditorBaseUC_KeyDown;
        }

        public FrameworkElement EditorParent { get; private set; }

        /// <summary>
        /// Returns true when the editor was removed; false means the input is invalid, so the
        /// editor stays and takes focus back.
        /// </summary>
        public virtual bool Disable()
        {
            if (!this.HasValidationErrors())
            {
                OverlayManager.RemoveEditor(this);
                return true;
            }
            else
            {
                this.GetFocus();
                return false;
            }
        }

        /// <summary>
        /// Call this method to put keyboard focus on this editor.
        /// If the editor is not yet loaded, this method will remember to put the keyboard focus there, once it is.
        /// </summary>
        public void FocusEditor()
        {
            if (this.IsLoaded)
            {
                this.GetFocus();
                OverlayManager.EditorHasFocus = true;
            }
            else
            {
                this.focusPending = true;
            }
        }

        protected virtual bool HasValidationErrors()
        {
            return false;
        }

        protected virtual void RestoreOldValues() { }

        protected abstract void GetFocus();

        private void EditorBaseUC_IsKeyboardFocusWithinChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // If the focus enters the editor (or one of the children controls) a IsKeyboardFocus changed event is raised.
            if ((bool)e.NewValue == true)
            {
                OverlayManager.EditorHasFocus = true;
            }
            else
            {
                // Focus leaving while the input is invalid makes Disable pull focus back, so focus
                // returns to the editor until the input validates.
                Disable();
            }
        }

        private void EditorBaseUC_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Escape)
            {
                this.RestoreOldValues();
                this.ForceDisable();
                return;
            }

            // tab pressed
            if (e.Key == Key.Tab || e.Key == Key.Return || e.Key == Key.Tab && (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift)
            {
                // EditorParent.Tag is true only for the time it takes to send focus to the parent
                // and move it on from there.
                Disable();
                EditorParent.Tag = true;                      
                Keyboard.Focus(EditorParent);
                // Focus moves relative to whatever element actually received focus from the
                // parent: to the previous element for Shift+Tab, and to the next element for Tab
                // or Return.
                var fe = Keyboard.FocusedElement as UIElement;
                if (fe != null)
                {
                    if (e.Key == Key.Tab && (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift)
                    {
                        fe.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
                    }
                    else
                    {
                        fe.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    }
                }
                EditorParent.Tag = false;
            }
        }

        void EditorBaseUC_Loaded(object sender, RoutedEventArgs e)
        {
            if (this.focusPending)
            {
                this.GetFocus();
                OverlayManager.EditorHasFocus = true;

                this.focusPending = false;
            }
        }

        void EditorBaseUC_MouseLeave(object sender, MouseEventArgs e)
        {

        }

        private void ForceDisable()
        {
            OverlayManager.RemoveEditor(this);
        }
    }
}
