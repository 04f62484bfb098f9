using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>018 pririrex.debugtests.exe: its report read from the Windows state a start seeds.</summary>
    public class DebugTestsTests
    {
        [Fact]
        public void ReportReadsEveryLineFromTheSeededState()
        {
            string windir = Path.Combine(PanelStub.Temp, "Windows");
            Directory.CreateDirectory(Path.Combine(windir, "Sysnative"));
            File.Copy(Path.Combine(PanelStub.BuildDir, "wuaueng.dll"), Path.Combine(windir, "Sysnative", "wuaueng.dll"), true);
            PanelStub.SetMachineValue(@"SOFTWARE\Microsoft\Powershell\3\PowerShellEngine", "PowerShellVersion", "5.1.19041.1");
            PanelStub.SetMachineValue(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client", "Version", "4.8.09032");
            PanelStub.SetMachineValue(@"SOFTWARE\ValneLin PririRex", "params", "SEEDED-ID");

            // windir is set in this process's environment, so the program run next looks under the
            // seeded folder.
            Environment.SetEnvironmentVariable("windir", windir);
            string[] lines = PanelStub.Run("pririrex.debugtests.exe", "", "x").Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);

            Assert.Equal(10, lines.Length);
            // The CPU line is compared with the model name from /proc/cpuinfo, taken as the
            // trimmed text after its first colon.
            string cpu = Array.Find(File.ReadAllLines("/proc/cpuinfo"), l => l.StartsWith("model name"));
            Assert.EndsWith(cpu.Substring(cpu.IndexOf(':') + 1).Trim(), lines[3].Trim());
            Assert.EndsWith("5.1.19041.1", lines[5]);
            Assert.EndsWith("7.9.9600.18970", lines[6]);
            Assert.EndsWith("4.8.09032", lines[7]);
            Assert.EndsWith("127.0.0.1", lines[8]);
            Assert.EndsWith("SEEDED-ID", lines[9]);

            // A 64-bit process (or 32-bit Windows) has no Sysnative: the file is read from System32.
            Directory.CreateDirectory(Path.Combine(windir, "System32"));
            File.Move(Path.Combine(windir, "Sysnative", "wuaueng.dll"), Path.Combine(windir, "System32", "wuaueng.dll"));
            Directory.Delete(Path.Combine(windir, "Sysnative"));
            // finally removes System32 so a later run starts with neither folder present.
            try { Assert.EndsWith("7.9.9600.18970", PanelStub.Run("pririrex.debugtests.exe", "", "x").Split('\n')[6]); }
            finally { Directory.Delete(Path.Combine(windir, "System32"), true); }
            // The seeded registry key is deleted so its id does not reach other tests.
            Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\ValneLin PririRex");
        }
    }
}
