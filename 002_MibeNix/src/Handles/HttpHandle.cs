/*
 * Prints one fixed line to the console and does nothing else.
 */
using System;

namespace MibeNix.Handles
{
    public static class HttpHandle
    {
        public static void httpLib()
        {
            Console.WriteLine("HttpLib handle: Open");
        }
    }
}
