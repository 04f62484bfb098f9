/*
 * Writes one fixed message to the console when testHandle2 is called.
 */
using System;
using System.Security.Principal;

namespace ValneLin.PririRex.Check2.CheckerHandle
{
    public static class CheckerClass
    {
        public static void testHandle2()
        {
            Console.WriteLine("I'm being handled.");
        }
    }

}
