/*
 * Writes one line to the console saying the SessionManager handle is open.
 */
using System;

namespace MibeNix.Handles
{
    public static class SessionHandle
    {
        public static void SessionManager()
        {
            Console.WriteLine("SessionManager handle: Open");
        }
    }
}
