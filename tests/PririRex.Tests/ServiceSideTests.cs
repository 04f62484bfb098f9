using System;
using System.Diagnostics;
using System.IO;
using System.ServiceProcess;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>The ValneLin service side: 013 pririrex.updater.exe, 006 pririrex.refresh.exe, 015 pririrex.check.exe.</summary>
    public class ServiceSideTests
    {
        public const string UpdateService = "PririRex Update Service";
        const string ModuleKey = @"SYSTEM\CurrentControlSet\Services\ValneLin PririRex Module";

        /// <summary>Registers the update service as its installer would; the panel announces this build's version.</summary>
        public static ServiceController RegisterUpdateService()
        {
            PanelStub.Ensure();
            PanelStub.Set("version=1.0.0");
            PanelStub.SetMachineValue(@"SYSTEM\CurrentControlSet\Services\" + UpdateService, "ImagePath", "\"" + Path.Combine(PanelStub.BuildDir, "pririrex.updaterservice.exe") + "\"");
            return new ServiceController(UpdateService);
        }

        public static void StopIfRunning(ServiceController sc)
        {
            // Refresh is needed because ServiceController keeps the last Status it read; without
            // it an already-stopped service might be sent a Stop.
            sc.Refresh();
            if (sc.Status == ServiceControllerStatus.Stopped) return;
            sc.Stop();
            sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(20));
        }

        /// <summary>
        /// The lock file's name is the service name with spaces turned into underscores; it throws
        /// if the file is absent.
        /// </summary>
        static int Pid() => int.Parse(File.ReadAllText("/tmp/service-PririRex_Update_Service.lock").Trim());

        [Fact]
        public void UpdaterStartsAStoppedServiceAndRestartsARunningOne()
        {
            var sc = RegisterUpdateService();
            StopIfRunning(sc);
            try
            {
                // The first run finds the service stopped and starts it; the second finds it
                // running and must restart it, which the changed PID shows.
                PanelStub.Run("pririrex.updater.exe");
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
                int first = Pid();

                PanelStub.Run("pririrex.updater.exe");
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
                Assert.NotEqual(first, Pid());
            }
            finally { StopIfRunning(sc); }
        }

        [Fact]
        public void UpdaterWaitsForAServiceThatStopsSlowly()
        {
            var sc = RegisterUpdateService();
            StopIfRunning(sc);
            try
            {
                sc.Start();
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
                int first = Pid();
                Process.Start("kill", "-STOP " + first).WaitForExit();   // it takes the stop request but ends only when continued
                var updater = Process.Start(new ProcessStartInfo("mono", $"\"{PanelStub.BuildDir}pririrex.updater.exe\"") { UseShellExecute = false });
                // For 7 s the frozen service cannot finish stopping while the updater waits; after
                // SIGCONT it ends, and the updater must finish within 30 s and leave a new process
                // running.
                System.Threading.Thread.Sleep(7000);
                Process.Start("kill", "-CONT " + first).WaitForExit();
                Assert.True(updater.WaitForExit(30000));
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
                Assert.NotEqual(first, Pid());
            }
            finally { StopIfRunning(sc); }
        }

        [Fact]
        public void RefreshKillsTheServiceProcessOrLogsWhyNot()
        {
            // A copy of sleep named pririrex.service gives refresh a process to find by that name,
            // and its 60 s run outlasts the test.
            string program = Path.Combine(PanelStub.Temp, "pririrex.service");
            File.Copy("/bin/sleep", program, true);
            var service = Process.Start(new ProcessStartInfo(program, "60") { UseShellExecute = false });

            PanelStub.Run("pririrex.refresh.exe");
            Assert.True(service.WaitForExit(5000));
            Assert.EndsWith("]Refresh Success", PanelStub.ReadLog("pririrex.log").TrimEnd());

            // With that process gone, the second run is expected to log this exception message to
            // the error log instead of a success line.
            PanelStub.Run("pririrex.refresh.exe");
            Assert.EndsWith("]Index was outside the bounds of the array.", PanelStub.ReadLog("pririrex_errors.log").TrimEnd());
        }

        [Fact]
        public void CheckStartsTheInstallerUnlessTheModuleIsAnAutomaticService()
        {
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(ModuleKey, false);
            string before = PanelStub.ReadLog("stand-ins.log");
            PanelStub.Run("pririrex.check.exe");
            Assert.True(PanelStub.WaitFor(() => PanelStub.ReadLog("stand-ins.log").Length > before.Length), "installer not started for a missing module");

            // Start 3 is a manual start and Type 16 a service in its own process; the check still
            // starts the installer and prints its message, while Start 2, automatic, makes it
            // print nothing.
            PanelStub.SetMachineValue(ModuleKey, "Start", 3);
            PanelStub.SetMachineValue(ModuleKey, "Type", 16);
            before = PanelStub.ReadLog("stand-ins.log");
            Assert.Contains("Installer Started...", PanelStub.Run("pririrex.check.exe"));
            Assert.True(PanelStub.WaitFor(() => PanelStub.ReadLog("stand-ins.log").Length > before.Length), "installer not started for a manual service");

            PanelStub.SetMachineValue(ModuleKey, "Start", 2);
            Assert.Equal("", PanelStub.Run("pririrex.check.exe"));
        }
    }
}
