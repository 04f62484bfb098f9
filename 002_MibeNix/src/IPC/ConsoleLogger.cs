/*
 * Writes messages to standard output with a level prefix; errors also print the full exception
 * when one is given.
 */
using System;

namespace MibeNix.IPC
{
    public sealed class ConsoleLogger : ILogger
    {
        public void Info(string message) => Console.WriteLine("[INFO]  " + message);
        public void Debug(string message) => Console.WriteLine("[DEBUG] " + message);
        public void Error(string message, Exception ex = null)
        {
            Console.WriteLine("[ERROR] " + message);
            if (ex != null) Console.WriteLine(ex);
        }
    }
}
