/*
 * Writes timestamped log lines to the console in a color per level and appends them to
 * PririRex.Updater.log in the temp folder. Every public method funnels into WriteLine, which holds
 * one lock so that color changes and file appends from different threads don't interleave. Debug
 * lines appear only when the AST_ACTIVEWEBAPI environment variable is non-empty. File write
 * failures are swallowed, so logging never throws into callers.
 */
using System;
using System.IO;

namespace MibeNix.Update
{
    // Minimal logger (console + file with rotation)
    internal static class Logger
    {
        private static readonly object _gate = new object();
        private static readonly bool _debugEnabled = !string.IsNullOrEmpty(Environment.GetEnvironmentVariable("AST_ACTIVEWEBAPI"));
        private static readonly string _logFile = Path.Combine(Path.GetTempPath(), "PririRex.Updater.log");
        /// <summary>
        /// 5 * 1024 * 1024 = 5,242,880 bytes; the check uses &gt;=, so a file of exactly that size
        /// is deleted outright rather than renamed.
        /// </summary>
        private static readonly long _maxLogSizeBytes = 5 * 1024 * 1024;

        private static string Now() => DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss.fff");

        public static void debug(string message) { if (_debugEnabled) WriteLine(Now() + " [DEBUG]: " + message, ConsoleColor.Gray); }
        public static void WriteInfo(string message) { WriteLine(Now() + " [INFO]: " + message, ConsoleColor.White); }
        public static void warning(string message) { WriteLine(Now() + " [WARNING]: " + message, ConsoleColor.Yellow); }
        public static void error(string message) { WriteLine(Now() + " [ERROR]: " + message, ConsoleColor.Red); }

        public static void error(Exception ex, string message = null)
        {
            if (!string.IsNullOrEmpty(message))
                WriteLine(Now() + " [ERROR]: " + message, ConsoleColor.Red);

            WriteLine(Now() + " [ERROR]: " + ex.Message, ConsoleColor.Red);
            // ex.ToString() includes the type, message, stack trace and inner exceptions, so the
            // message text appears twice.
            WriteLine(ex.ToString(), ConsoleColor.DarkRed);
        }

        private static void WriteLine(string msg, ConsoleColor color)
        {
            lock (_gate)
            {
                var prev = Console.ForegroundColor;
                try
                {
                    Console.ForegroundColor = color;
                    Console.WriteLine(msg);
                }
                finally { Console.ForegroundColor = prev; }

                try
                {
                    // Rotation runs inside the lock before each append, so the size check and
                    // delete can't race another writer in this process.
                    RotateLogIfNeeded();
                    File.AppendAllText(_logFile, msg + Environment.NewLine);
                }
                catch { /* ignore logging failures */ }
            }
        }

        private static void RotateLogIfNeeded()
        {
            try
            {
                if (File.Exists(_logFile))
                {
                    var fi = new FileInfo(_logFile);
                    if (fi.Length >= _maxLogSizeBytes)
                    {
                        File.Delete(_logFile);
                    }
                }
            }
            catch { /* ignore */ }
        }
    }
}
