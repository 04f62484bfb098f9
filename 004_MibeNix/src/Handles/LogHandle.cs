/*
 * Prints a fixed message to the console announcing that the log manager handle is open.
 */
using System;

namespace MibeNix.Handles
{
    public static class LogHandle
    {
        public static void LogManager()
        {
            Console.WriteLine("LogManager handle: Open");
        }
    }
}
