/*
 * Only prints a fixed open message to the console and returns nothing.
 */
using System;

namespace MibeNix.Handles
{
    public static class CommonHandle
    {
        public static void CommonLib()
        {
            Console.WriteLine("Common  handle: Open");
        }
    }
}
