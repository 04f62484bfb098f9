using System.Diagnostics;

namespace MibeNix.CommonLib
{
    public static class ProcessUtil
    {
        public static bool IsProcessRunning(string processName) => Process.GetProcessesByName(processName).Length > 0;

        /// <summary>
        /// Starts a program with its arguments, waiting for it to end when asked.
        /// </summary>
        public static void ExecuteProcess(string fileName, string arguments, bool waitForExit)
        {
            using (var process = Process.Start(new ProcessStartInfo(fileName, arguments) { UseShellExecute = false }))
            {
                if (waitForExit) process.WaitForExit();
            }
        }
    }
}
