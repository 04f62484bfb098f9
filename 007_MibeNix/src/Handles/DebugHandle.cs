/*
 * Writes a fixed status line to whatever Console output is currently set.
 */
using System;

namespace MibeNix.Handles;

public static class DebugHandle
{
    public static void DebugConsole()
    {
        Console.WriteLine("Debug Console handle: Open");
    }
}
