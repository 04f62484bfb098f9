/*
 * Ends the process with exit code 0, either on a close request, after launching a new instance for
 * a restart, or directly; both public paths finish through ForcefullyExit.
 */
using MibeNix.DataLib;
using System;
using System.Windows.Threading;

namespace MibeNix.GUI.Classes
{
    public static class ExitApp
    {
        public static void HandleCloseMessage()
        {
            LogManager.LogFunctions.Log("ERROR", "Received a CLOSE_APP request. Closing.");
            try
            {
                System.Environment.Exit(0);
            }
            catch (Exception ex)
            {
                MibeNix.LogManager.LogFunctions.Log("ERROR",
                    "Error shutting down CEF: " + ex.Message);
            }

            // Reached only if Environment.Exit above throws, so pipe work is cancelled before the
            // final exit attempt.
            Program.CancelPipeOperations();

            ExitApp.ForcefullyExit();
        }

        public static void RestartApp()
        {
            // Starts the new instance before this one exits.
            CommonLib.ProcessUtil.ExecuteProcess(PririRexData.ASExePath, "/skipmutex", false);

            ExitApp.ForcefullyExit();
        }

        public static void ForcefullyExit()
        {
            // Kill process in case it's still running
            System.Environment.Exit(0);
        }
    }
}
