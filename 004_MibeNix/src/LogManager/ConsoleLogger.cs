using System;

namespace MibeNix.LogManager
{
    public static class ConsoleLogger
    {
        /// <summary>
        /// Writes one time-stamped line to the console in the given colour.
        /// </summary>
        public static void ConsoleLog(string message, ConsoleColor color)
        {
            Console.ForegroundColor = color;
            Console.WriteLine(string.Format("{0}: {1}", DateTime.Now, message));
            Console.ResetColor();
        }
    }
}
