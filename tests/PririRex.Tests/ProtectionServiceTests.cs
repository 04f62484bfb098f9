using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.ServiceProcess;
using MibeNix.IPC;
using MibeNix.Service;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>020 PririRex.Service.exe, started through the service-control stand-in under mono-service.</summary>
    public class ProtectionServiceTests
    {
        /// <summary>
        /// Both paths are relative to HKEY_LOCAL_MACHINE. Interfaces holds one subkey per adapter
        /// ID, whose NameServer value the service rewrites, and Session holds
        /// PendingFileRenameOperations.
        /// </summary>
        const string Interfaces = @"SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces";
        const string Session = @"SYSTEM\CurrentControlSet\Control\Session Manager";

        /// <summary>Runs C# in a fresh process, which reads the registry as another program does, and returns what it printed.</summary>
        static string Fresh(string code) => PanelStub.CSharp(code);

        /// <summary>Reads (or first sets) an adapter's name servers.</summary>
        static string NameServer(string id, string set = null) =>
            Fresh($@"var k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@""{Interfaces}\{id}"");
{(set == null ? "" : $@"k.SetValue(""NameServer"", ""{set}""); k.Flush();")}
System.Console.Write(k.GetValue(""NameServer""));");

        /// <summary>
        /// Joins the multi-string value with "|" so an assertion can compare it as one string, and
        /// reads it in a fresh process so the service's writes are seen as another program would
        /// see them.
        /// </summary>
        static string PendingRenames() =>
            Fresh($@"System.Console.Write(string.Join(""|"", (string[])Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@""{Session}"").GetValue(""PendingFileRenameOperations"")));");

        /// <summary>The IP-enabled adapters the service points, as WMI lists them (their keys may not exist yet).</summary>
        static string[] Adapters()
        {
            // The WHERE clause keeps only IP-enabled adapters, and SettingID is the identifier
            // that names each adapter's subkey under Interfaces.
            using (var searcher = new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled=True"))
                return searcher.Get().Cast<System.Management.ManagementObject>().Select(m => (string)m["SettingID"]).ToArray();
        }

        /// <summary>
        /// Gives 0 when no process's command line contains the DNS server's name, because
        /// FirstOrDefault over ints yields 0; the tests treat 0 as "not running".
        /// </summary>
        static int DnsPid() => Process.GetProcesses().Where(p => PanelStub.Cmdline(p).Contains("pririrex.dns.exe"))
            .Select(p => p.Id).FirstOrDefault();

        [Fact]
        public void StartDropsPririrexRenamesPointsDnsHereRespawnsWatchesAndStopRestores()
        {
            // Seeds two unrelated renames and two under C:\Pririrex; after start the test expects
            // only the two .tmp entries to remain, in their order.
            PanelStub.SetMachineValue(Session, "PendingFileRenameOperations", new[] { @"\??\C:\a.tmp", @"\??\C:\a2.tmp", @"\??\C:\Pririrex\x.dll", @"\??\C:\Pririrex\y.dll" });
            PanelStub.SetMachineValue(@"SYSTEM\CurrentControlSet\Services\PririRex.Service", "ImagePath", "\"" + Path.Combine(PanelStub.BuildDir, "PririRex.Service.exe") + "\"");
            var sc = new ServiceController("PririRex.Service");
            ServiceSideTests.StopIfRunning(sc);   // the updater's rollback starts it
            string[] adapters = Adapters();
            foreach (string id in adapters) PanelStub.SetMachineValue($@"{Interfaces}\{id}", "NameServer", "10.1.1.1,10.1.1.2");
            // The test needs at least one IP-enabled adapter; with none, indexing throws before
            // the try is reached.
            string adapter = adapters[0];
            try
            {
                // The DNS server binds port 53 here, where the upstream stand-in of the DNS tests listens.
                Process.Start("pkill", "-f UpstreamDns.exe").WaitForExit();
                sc.Start();
                sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(20));
                // WaitFor polls because the service can apply its changes after it reports
                // Running; the second argument puts the value actually read into the failure
                // message.
                Assert.True(PanelStub.WaitFor(() => PendingRenames() == @"\??\C:\a.tmp|\??\C:\a2.tmp"), PendingRenames());
                Assert.True(PanelStub.WaitFor(() => NameServer(adapter) == "127.0.0.1,10.1.1.1,10.1.1.2"), NameServer(adapter));
                Assert.True(PanelStub.WaitFor(() => DnsPid() != 0), "pririrex.dns.exe not started");

                // The kill uses signal 9 so the DNS server ends abruptly; the respawned server
                // must then have a different PID from this one.
                int first = DnsPid();
                Process.Start("kill", "-9 " + first).WaitForExit();
                Assert.True(PanelStub.WaitFor(() => DnsPid() != 0 && DnsPid() != first), "pririrex.dns.exe not respawned");

                // Overwrites the adapter's servers behind the service's back, and the watcher must
                // put loopback back at the front.
                NameServer(adapter, "9.9.9.9");
                Assert.True(PanelStub.WaitFor(() => NameServer(adapter).StartsWith("127.0.0.1")), "the watcher did not point the adapter back");
            }
            finally
            {
                ServiceSideTests.StopIfRunning(sc);
                // DeleteValue with false does not throw when the value is already gone, so cleanup
                // works whether or not the test got that far.
                Fresh($@"var k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@""{Session}""); k.DeleteValue(""PendingFileRenameOperations"", false); k.Flush();");
                string zone = Path.Combine(PanelStub.BuildDir, "..", "tests", "data", "zone.txt");
                Process.Start(new ProcessStartInfo("sh", $"-c \"exec mono '{PanelStub.BuildDir}UpstreamDns.exe' 10.53.0.1 '{zone}' >> '{PanelStub.Temp}/UpstreamDns.log' 2>&1\"") { UseShellExecute = false });
            }
            // These checks sit after the finally block, so they run only when the body passed:
            // after stop, no DNS server is left and the adapter is back to its seeded servers
            // without loopback.
            Assert.Equal(0, DnsPid());
            Assert.Equal("10.1.1.1,10.1.1.2", NameServer(adapter));
        }

        [Fact]
        public void RespawnGatesCoolDownBurstsAndStopAfterSix()
        {
            var dns = typeof(PririRexService).Assembly.GetType("MibeNix.Service.Dns");
            FieldInfo F(string name) => dns.GetField(name, BindingFlags.NonPublic | BindingFlags.Static);
            var schedule = dns.GetMethod("ScheduleDnsRespawn");
            var exits = (System.Collections.Generic.Queue<DateTime>)F("_dnsExitTimes").GetValue(null);
            try
            {
                // Three exit times now, plus the exit this call records, make the burst; the 55–60
                // s range leaves room for the time that passes before the field is read.
                for (int i = 0; i < 3; i++) exits.Enqueue(DateTime.UtcNow);
                schedule.Invoke(null, new object[] { false });   // a fourth exit within 10 s: a burst
                Assert.InRange(((DateTime)F("_dnsNextAllowedRespawnUtc").GetValue(null) - DateTime.UtcNow).TotalSeconds, 55, 60);

                // With three earlier respawns, the same burst brings a cool-down of about 300 s
                // instead of 60.
                F("_dnsRespawnCount").SetValue(null, 3);
                schedule.Invoke(null, new object[] { false });   // a burst after three respawns
                Assert.InRange(((DateTime)F("_dnsNextAllowedRespawnUtc").GetValue(null) - DateTime.UtcNow).TotalSeconds, 295, 300);

                // At six respawns the scheduler turns respawning off altogether.
                F("_dnsRespawnCount").SetValue(null, 6);
                schedule.Invoke(null, new object[] { false });
                Assert.True((bool)F("_dnsRespawnDisabled").GetValue(null));
            }
            finally
            {
                ((System.Threading.CancellationTokenSource)F("_dnsRespawnCts").GetValue(null))?.Cancel();
                // Resets every static field the test touched so later tests in this process start
                // fresh; the Cancel before it drops any respawn the calls scheduled.
                F("_dnsRespawnDisabled").SetValue(null, false);
                F("_dnsRespawnCount").SetValue(null, 0);
                F("_dnsNextAllowedRespawnUtc").SetValue(null, DateTime.MinValue);
                exits.Clear();
            }
        }

        [Fact]
        public void StopCancelsAWaitingRespawn()
        {
            var dns = typeof(PririRexService).Assembly.GetType("MibeNix.Service.Dns");
            FieldInfo F(string name) => dns.GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static);
            var stop = dns.GetMethod("StopDnsIfRunning");
            try
            {
                // The gate is 2 s ahead, so the scheduled respawn has to wait. Stop comes during
                // that wait, and the 4 s sleep outlasts the gate, so a respawn that was not
                // cancelled would have set _dnsProc.
                F("_dnsNextAllowedRespawnUtc").SetValue(null, DateTime.UtcNow.AddSeconds(2));
                dns.GetMethod("ScheduleDnsRespawn").Invoke(null, new object[] { false });
                stop.Invoke(null, null);
                System.Threading.Thread.Sleep(4000);
                Assert.Null(F("_dnsProc").GetValue(null));
            }
            finally
            {
                // Stopping again and pkill remove any DNS server that did start, and the counters
                // are reset as in the burst test.
                stop.Invoke(null, null);
                Process.Start("pkill", "-f pririrex.dns.exe").WaitForExit();
                F("_dnsRespawnCount").SetValue(null, 0);
                F("_dnsNextAllowedRespawnUtc").SetValue(null, DateTime.MinValue);
                ((System.Collections.Generic.Queue<DateTime>)F("_dnsExitTimes").GetValue(null)).Clear();
            }
        }

        [Fact]
        public void WatcherFixesWhenAnyChangedAdapterLostLoopback()
        {
            var holdsLoopback = typeof(PririRexService).Assembly.GetType("MibeNix.Service.DnsWatcher").GetMethod("ContainsLocalDnsFor", BindingFlags.NonPublic | BindingFlags.Static);
            var snapshot = new System.Collections.Generic.Dictionary<string, string> { ["{a}"] = "127.0.0.1,10.1.1.1|", ["{b}"] = "9.9.9.9|" };
            Assert.False((bool)holdsLoopback.Invoke(null, new object[] { snapshot, new[] { "{a}", "{b}" } }));
            Assert.True((bool)holdsLoopback.Invoke(null, new object[] { snapshot, new[] { "{a}" } }));
        }

        [Fact]
        public void PipeFunctionsAnswerThroughTheInvoker()
        {
            // Registering the type lets Invoke find HealthCheck and RemoveProtection by name; with
            // no DNS server running, HealthCheck still answers "ok" with that message.
            FunctionInvoker.RegisterType(typeof(PririRexService));
            Assert.Equal(("ok", "DNS server not running"), FunctionInvoker.Invoke("HealthCheck", null));
            Assert.Equal(("ok", "OK"), FunctionInvoker.Invoke("RemoveProtection", null));
            // Answer is private static and is called with a bare "ping" request, which must get
            // "pong".
            var answer = (PipeResponse)typeof(PririRexService).GetMethod("Answer", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { new PipeRequest { Type = "ping" } });
            Assert.Equal(("ok", "pong"), (answer.Status, answer.Result));
        }

        [Fact]
        public void BlockDomainsGivesAHostsLineEach()
        {
            var block = typeof(PririRexService).Assembly.GetType("MibeNix.Service.Dns").GetMethod("BlockDomains");
            Assert.Equal("127.0.0.1 a.example" + Environment.NewLine + "127.0.0.1 b.example" + Environment.NewLine, block.Invoke(null, new object[] { "a.example;b.example" }));
        }
    }
}
