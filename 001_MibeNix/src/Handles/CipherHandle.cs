/*
 * Writes a fixed line to the console announcing the cipher handle.
 */
using System;

namespace MibeNix.Handles
{
    public static class CipherHandle
    {
        public static void CipherLib()
        {
            Console.WriteLine("CipherLib handle: Open");
        }
    }
}
