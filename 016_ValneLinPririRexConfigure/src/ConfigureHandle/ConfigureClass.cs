/*
 * Prints a fixed message to the console when testHandle3 is called.
 */
using System;

namespace ValneLin.PririRex.Configure.ConfigureHandle
{
    public static class ConfigureClass
    {
        public static void testHandle3()
        {
            Console.WriteLine("I'm being handled.");
        }
    }
}
