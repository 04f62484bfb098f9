// STAND-IN for programs that the code starts and that are not in this repository: the legacy
// installer pririrex.installer.exe (started by 015, 016, 023) and msiexec.exe (started by 008).
// It only logs that it ran, under which name and with which arguments, to stand-ins.log in the
// TEMP folder and to the console, and exits 0.
using System;
using System.IO;

static class Program
{
    static void Main(string[] args)
    {
        string line = $"[{DateTime.Now:O}] {AppDomain.CurrentDomain.FriendlyName} {string.Join(" ", args)}";
        Console.WriteLine(line);
        File.AppendAllText(Path.Combine(Path.GetTempPath(), "stand-ins.log"), line + Environment.NewLine);
    }
}
