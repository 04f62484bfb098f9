/*
 * Opens a Win32 console window for the process and rebinds .NET's Console output, input and error
 * streams to it, so that Console calls go to that window.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace MibeNix.DebugConsole;

public static class DebugWindow
{
    /// <summary>
    /// Win32 standard device identifiers passed to GetStdHandle and SetStdHandle.
    /// </summary>
    const int STD_OUTPUT_HANDLE = -11;
    const int STD_INPUT_HANDLE = -10;
    const int STD_ERROR_HANDLE = -12;

    [DllImport("kernel32.dll")]
    static extern bool AllocConsole();

    [DllImport("kernel32.dll")]
    static extern IntPtr GetStdHandle(int nStdHandle);

    [DllImport("kernel32.dll")]
    static extern bool SetStdHandle(int nStdHandle, IntPtr handle);

    /// <summary>
    /// Call this before console output is expected; the Console writers and reader set here replace
    /// any set earlier.
    /// </summary>
    public static void AttachConsole()
    {
        // Create Console
        AllocConsole();

        // Register Console Output
        IntPtr stdOutputHandle = GetStdHandle(STD_OUTPUT_HANDLE);
        SetStdHandle(STD_OUTPUT_HANDLE, stdOutputHandle);
        // AutoFlush makes each write appear immediately instead of waiting in the writer's buffer.
        Console.SetOut(new StreamWriter(Console.OpenStandardOutput()) { AutoFlush = true });

        // Register Console Input
        IntPtr stdInputHandle = GetStdHandle(STD_INPUT_HANDLE);
        SetStdHandle(STD_INPUT_HANDLE, stdInputHandle);
        Console.SetIn(new StreamReader(Console.OpenStandardInput()));

        // Register Console Error
        IntPtr stdErrorHandle = GetStdHandle(STD_ERROR_HANDLE);
        SetStdHandle(STD_ERROR_HANDLE, stdErrorHandle);
        Console.SetError(new StreamWriter(Console.OpenStandardError()) { AutoFlush = true });

        // Test Console Output
        Console.WriteLine("Debug Console");
    }
}
