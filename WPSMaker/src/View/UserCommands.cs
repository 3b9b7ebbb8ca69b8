/*
 * Defines the application's routed UI commands as static properties that the static constructor
 * builds once, before any of them is first read, so menus, toolbars and command bindings share the
 * same instances. Each command gets a display text, a name and UserCommands as its owner type.
 * Only Exit, EditJointGeometry and CurrentDocSettings carry keyboard gestures. Because the setters
 * are private, the commands stay as created after type initialization.
 */
using System.Windows.Input;

namespace WPSMaker.View
{
    /// <summary>
    /// This class represents user commands.
    /// </summary>
    public static class UserCommands
    {
        // ----------------------------------------
        // File commands
        // ----------------------------------------
        public static RoutedUICommand Exit { get; private set; }
        public static RoutedUICommand PageSetup { get; private set; }

        // ----------------------------------------
        // Tool commands
        // ----------------------------------------
        public static RoutedUICommand EditJointGeometry { get; private set; }

        // WeldOverlayLayer Toolbar
        public static RoutedUICommand AddLayer { get; private set; }
        public static RoutedUICommand RemoveLayer { get; private set; }
        public static RoutedUICommand DuplicateLayer { get; private set; }

        // ProcessParameters Toolbar
        public static RoutedUICommand AddElectrode { get; private set; }
        public static RoutedUICommand RemoveElectrode { get; private set; }
        public static RoutedUICommand DisplayEmptyFields { get; private set; }

        // ----------------------------------------
        // Settings commands
        // ----------------------------------------
        public static RoutedUICommand CurrentDocSettings { get; private set; }
        public static RoutedUICommand DefaultDocSettings { get; private set; }
        public static RoutedUICommand LanguageSettings { get; private set; }

        // ----------------------------------------
        // Help commands
        // ----------------------------------------
        public static RoutedUICommand LicenseData { get; private set; }
        public static RoutedUICommand CheckUpdate { get; private set; }
        public static RoutedUICommand About { get; private set; }

        static UserCommands() 
        {
            // The Exit gesture is added to this collection. A new collection is created before
            // each later shortcut, so gestures added there do not go into a collection already
            // handed to an earlier command.
            InputGestureCollection inputs = new InputGestureCollection();

            // ----------------------------------------
            // File commands
            // ----------------------------------------
            inputs.Add(new KeyGesture(Key.F4, ModifierKeys.Alt, "Alt+F4"));
            // The underscore in "_Exit" marks E as the access key when the text is used as a menu
            // header; "Exit" is the command's Name.
            Exit = new RoutedUICommand("_Exit", "Exit", typeof(UserCommands), inputs);
            // Commands built without a gesture collection have no keyboard shortcut of their own.
            PageSetup = new RoutedUICommand("Page Setup", "PageSetup", typeof(UserCommands));

            // ----------------------------------------
            // Tool commands
            // ----------------------------------------
            inputs = new InputGestureCollection();
            // The third argument is only the display string for the gesture; the Key and
            // ModifierKeys values decide which keys trigger it.
            inputs.Add(new KeyGesture(Key.G, ModifierKeys.Control, "Crtl+G"));
            // The Name given here is "EditGeometry", not the property name, so any lookup by
            // command Name must use that string.
            EditJointGeometry = new RoutedUICommand("Edit Geometry", "EditGeometry", typeof(UserCommands), inputs);

            // WeldOverlayLayer Toolbar
            AddLayer = new RoutedUICommand("Add Layer", "AddLayer", typeof(UserCommands));
            RemoveLayer = new RoutedUICommand("Remove Layer", "RemoveLayer", typeof(UserCommands));
            DuplicateLayer = new RoutedUICommand("Duplicate Layer", "DuplicateLayer", typeof(UserCommands));

            // ProcessParameters Toolbar
            AddElectrode = new RoutedUICommand("Add Electrode", "AddElectrode", typeof(UserCommands));
            RemoveElectrode = new RoutedUICommand("Remove Electrode", "RemoveElectrode", typeof(UserCommands));
            DisplayEmptyFields = new RoutedUICommand("Display Empty Fields", "DisplayEmptyFields", typeof(UserCommands));

            // ----------------------------------------
            // Settings commands
            // ----------------------------------------
            inputs = new InputGestureCollection();
            // This Ctrl+D gesture goes to CurrentDocSettings only; DefaultDocSettings and
            // LanguageSettings are created without gestures.
            inputs.Add(new KeyGesture(Key.D, ModifierKeys.Control, "Crtl+D"));
            CurrentDocSettings = new RoutedUICommand("Current Document Settings", "CurrentDocSettings", typeof(UserCommands), inputs);
            // The Name "DefaultSettings" differs from the property name DefaultDocSettings.
            DefaultDocSettings = new RoutedUICommand("Default Settings", "DefaultSettings", typeof(UserCommands));
            LanguageSettings = new RoutedUICommand("Language Settings", "LanguageSettings", typeof(UserCommands));

            // ----------------------------------------
            // Help commands
            // ----------------------------------------

            LicenseData = new RoutedUICommand("License Data", "LicenseData", typeof(UserCommands));
            CheckUpdate = new RoutedUICommand("Check Update", "CheckUpdate", typeof(UserCommands));
            About = new RoutedUICommand("About", "About", typeof(UserCommands));
        }
    }
}
