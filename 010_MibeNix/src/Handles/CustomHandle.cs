/*
 * Writes one fixed line to the console when CustomLib runs.
 */
using System;

namespace MibeNix.Handles
{
    public static class CustomHandle
    {
        public static void CustomLib()
        {
            Console.WriteLine("CustomLib handle: Open");
        }
    }
}
