/*
 * Holds one static method that writes a fixed message to the console.
 */
using System;

namespace ValneLin.PririRex.Refresh.RefreshHandle
{
    public static class RefreshClass
    {
        public static void testHandle5()
        {
             Console.WriteLine("I'm being handled.");
        }
    }
}
