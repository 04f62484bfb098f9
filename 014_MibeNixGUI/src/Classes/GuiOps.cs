using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using MibeNix.IPC;
using Newtonsoft.Json;
using MibeNix.LogManager;
using CefSharp.WinForms;
using CefSharp;
using static MibeNix.GUI.FormWindow;
using Newtonsoft.Json.Linq;

namespace MibeNix.GUI.Classes
{
    class GuiOps
    {
        [DllImport("User32.dll")]
        private static extern bool SetForegroundWindow(IntPtr hWnd);
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool PostMessage(IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam);
        [DllImport("User32.dll")]
        static extern bool ShowWindowAsync(IntPtr hWnd, int nCmdShow);
        /// <summary>
        /// ShowWindow command value that restores a minimized window to its previous size and
        /// position.
        /// </summary>
        const int SW_RESTORE = 9;
        [DllImport("User32.dll")]
        static extern IntPtr FindWindow(string lpClassName, string lpWindowName);
        const uint WM_USER = 0x0400;
        /// <summary>
        /// 0x0401, the first message number above WM_USER, so it does not clash with system
        /// messages; the main window's own handler decides what it does.
        /// </summary>
        const uint WM_CUSTOM_RESTORE = WM_USER + 1;

        /// <summary>
        /// Makes a value safe inside a single-quoted JavaScript string. Backslashes are doubled
        /// first, so the backslashes added later are not doubled again: a'b becomes a\'b. A null
        /// value becomes an empty string.
        /// </summary>
        private static string EscapeJsString(string value)
        {
            return (value ?? "").Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n");
        }

        /// <summary>
        /// Called by the background service through the pipe.
        /// </summary>
        [PipeCallable("ShowAlert")]
        public static void ShowAlert(string rule, string path, string name)
        {
            // Try to find the window by its title
            IntPtr hwnd = FindWindow(null, "ValneLin PririRex");
            // FindWindow matches the exact title of a top-level window; a zero handle means no
            // such window exists.
            if (hwnd != IntPtr.Zero)
            {
                // Restore the window if minimized
                ShowWindowAsync(hwnd, SW_RESTORE);  // SW_RESTORE

                // Bring the window to the foreground
                PostMessage(hwnd, WM_CUSTOM_RESTORE, IntPtr.Zero, IntPtr.Zero);
                SetForegroundWindow(hwnd);
            }
            else
            {
                // If the window isn't found, call the FormWindow.showWindow() method
                FormWindow.showWindow();
            }

            // JSON serialization wraps the path in double quotes and escapes it, so C:\a arrives
            // at the page as "C:\\a", quotes included. Single quotes are escaped afterwards
            // because the result sits inside a single-quoted argument.
            string escapedFilename = JsonConvert.SerializeObject(path ?? "").Replace("'", "\\'");

            // Evaluate the JavaScript function to open the alert trigger
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync($@"openAlertTrigger('{EscapeJsString(rule)}', '{escapedFilename}', '{EscapeJsString(name)}');");
        }

        [PipeCallable("ShowUninstall")]
        public static string ShowUninstall()
        {
            // Try to find the window by its title
            IntPtr hwnd = FindWindow(null, "ValneLin PririRex");
            if (hwnd != IntPtr.Zero)
            {
                // Restore the window if minimized
                ShowWindowAsync(hwnd, SW_RESTORE);  // SW_RESTORE

                // Bring the window to the foreground
                PostMessage(hwnd, WM_CUSTOM_RESTORE, IntPtr.Zero, IntPtr.Zero);
                SetForegroundWindow(hwnd);
            }
            else
            {
                // If the window isn't found, call the FormWindow.showWindow() method
                FormWindow.showWindow();
            }

            // Starts the page's 60 countdown with the uninstall action. The call is not awaited,
            // so the returned string only means the request was sent.
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync<string>($@"openCountdown('uninstall', 60, 'uninstall');");

            return "unstalling_countdown";
        }

        [PipeCallable("disableBrowserPlugin")]
        public static string disableBrowserPlugin()
        {
            // Saves the setting in the page's storage first, then updates the visible switch. Both
            // scripts are sent without waiting for a result.
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync("localStorage.setItem('browser_plugin', 'false')");
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync("setProtectionSwitch('browserpluginswitch', 'protection-sw', false)");

            return "disabled";
        }

        [PipeCallable("enableBrowserPlugin")]
        public static string enableBrowserPlugin()
        {
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync("localStorage.setItem('browser_plugin', 'true')");
            CefSettingsCallbacks.cefMain.EvaluateScriptAsync("setProtectionSwitch('browserpluginswitch', 'protection-sw', true)");

            return "enabled";
        }

        [PipeCallable("ShowWindow")]
        public static void ShowWindow()
        {
            // Try to find the window by its title
            IntPtr hwnd = FindWindow(null, "ValneLin PririRex");

            if (hwnd != IntPtr.Zero)
            {
                // Restore the window if minimized
                ShowWindowAsync(hwnd, SW_RESTORE);  // SW_RESTORE

                // Bring the window to the foreground
                PostMessage(hwnd, WM_CUSTOM_RESTORE, IntPtr.Zero, IntPtr.Zero);
                SetForegroundWindow(hwnd);
            }

            // The page reloads even when no window with the title was found.
            CefSettingsCallbacks.cefMain.Refresh();
        }

        [PipeCallable("appRestoreWindow")]
        public static void appRestoreWindow(string whandle)
        {
            // Null, empty or non-numeric input does nothing. The handle is given as a decimal
            // number, such as "197834".
            if (string.IsNullOrEmpty(whandle)) return;

            // Try to parse the parameter as an integer (assuming it's a handle)
            if (!long.TryParse(whandle, out long handle))
                return;

            IntPtr hWnd = new IntPtr(handle);
            if (hWnd != IntPtr.Zero)
            {
                PostMessage(hWnd, WM_CUSTOM_RESTORE, IntPtr.Zero, IntPtr.Zero);
                SetForegroundWindow(hWnd);
            }
        }

        [PipeCallable("Elevate")]
        public static void Elevate()
        {
            CommonLib.ElevatedPrivileges.GotAdminPermissions();
        }

        [PipeCallable("test")]
        public static void test()
        {
            // Show a MessageBox
            MessageBox.Show(
                "Test message from GUI Ops",  // Message to show
                "Test",                       // Title of the MessageBox
                MessageBoxButtons.OK,                      // Buttons to display
                MessageBoxIcon.Information                 // Icon to display
            );
        }
    }
}
