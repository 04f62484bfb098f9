/*
 * Writes one fixed line to standard output when testHandle6 is called.
 */
using System;

namespace ValneLin.PririRex.Updater.UpdaterHandle
{
    public static class UpdaterClass
    {
        public static void testHandle6()
        {
            Console.WriteLine("I'm being handled.");
        }
    }
}
