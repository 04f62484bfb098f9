using System;
using System.Windows.Forms;
using System.Threading.Tasks;
using MibeNix.GUI.Classes;
using MibeNix.DataLib;

namespace MibeNix.GUI
{
    public static class FormWindow
    {
        /// <summary>
        /// Runs the action on the main form's UI thread. When called from another thread, the await
        /// only covers queuing the action through BeginInvoke, so the returned task can finish
        /// before the action has run.
        /// </summary>
        public static async Task SafeInvokeAsync(Action action)
        {
            if (Program.MainForm.InvokeRequired)
            {
                //Set Value to Invoke method
                await Task.Run(() =>
                {
                    return Program.MainForm.BeginInvoke(action);
                });
            }
            else
            {
                //Set value to Direct Method
                action();
            }
        }
        public static void showWindow()
        {
            // The window is restored from minimized even when pop-ups are disabled; with them
            // enabled, the branch below restores it and brings it to the front.
            if (InitializedForms.disablePopups) Program.MainForm.WindowState = FormWindowState.Normal;
            if (!InitializedForms.disablePopups)
            {
                if (Program.MainForm.WindowState == FormWindowState.Minimized)
                {
                    //Makes form transparent
                    Program.MainForm.Opacity = 0;
                    //THEN make form normal
                    Program.MainForm.WindowState = FormWindowState.Normal;
                    Program.MainForm.BringToFront();
                    Program.MainForm.Focus();
                    Program.MainForm.Invalidate();
                    Program.MainForm.Refresh();
                    // The embedded browser view may not exist yet, so it is focused and redrawn
                    // only when it has been created.
                    if (CefSettingsCallbacks.cefMain != null)
                    {
                        CefSettingsCallbacks.cefMain.BringToFront();
                        CefSettingsCallbacks.cefMain.Focus();
                        CefSettingsCallbacks.cefMain.Invalidate();
                    }

                    Program.MainForm.Opacity = 1; //Makes form visible again after de-minimizing it.
                }
                else
                {
                    //Make the window toggle back and forth like a modal form without being one.
                    Program.MainForm.TopMost = true;
                    // Setting TopMost briefly lifts the window above other applications. Clearing
                    // it straight after stops the window from staying pinned on top.
                    Program.MainForm.BringToFront();
                    Program.MainForm.TopMost = false;
                }
            }
        }
    }
}
