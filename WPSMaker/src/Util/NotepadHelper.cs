/*
 * Shows text in a new Notepad window through Win32 calls. It starts the process and waits for it
 * to become input-idle. It can then retitle the main window. Finally it finds the child Edit
 * control, puts the message there with WM_SETTEXT and sets the control's modified flag.
 */
namespace WPSMaker.Util
{
    using System;
    using System.Diagnostics;
    using System.Runtime.InteropServices;

    public static class NotepadHelper
    {
        private const int EM_SETMODIFY = 0xB9;
        private const int WM_SETTEXT = 0x000C;

        #region Public methods and operators

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        static extern IntPtr FindWindowEx(IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow);
        
        [DllImport("User32.dll", CharSet = CharSet.Unicode)]
        static extern int SendMessage(IntPtr hWnd, int uMsg, int wParam, string lParam);
        
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        static extern int SetWindowText(IntPtr hWnd, string text);
        
        public static void ShowMessage(string message = null, string title = null)
        {

            var proc = Process.Start(new ProcessStartInfo("notepad.exe"));     // Starts notepad.exe 

            // The wait gives Notepad time to create its main window, whose handle the following
            // calls use.
            proc.WaitForInputIdle();

            if (!string.IsNullOrEmpty(title))
            {
                SetWindowText(proc.MainWindowHandle, title);
            }

            if (proc != null && !string.IsNullOrEmpty(message))
            {
                // A zero child-after handle and a null window name make FindWindowEx return the
                // first child window of class Edit.
                IntPtr child = FindWindowEx(proc.MainWindowHandle, new IntPtr(0), "Edit", null);

                SendMessage(child, WM_SETTEXT, 0, message);         // Written message in notepad

                SendMessage(child, EM_SETMODIFY, 1, null);          //Closing, then prompt opening up
            }
        }
        #endregion
    }
}
