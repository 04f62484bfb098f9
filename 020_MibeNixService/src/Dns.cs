using MibeNix.CommonLib;
using MibeNix.LogManager;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using static System.Int32;

namespace MibeNix.Service
{
    static class Dns
    {
        #region ------------------- Variables -------------------
        /// <summary>
        /// Updated only by StopDNSServer here. Callers must not treat it as proof that the process
        /// is alive.
        /// </summary>
        public static Boolean isDNSServerRunning = false;

        public static string primaryDns;
        public static string secondaryDns;

        public static Process _dnsProc;
        private static CancellationTokenSource _dnsRespawnCts;
        private static readonly object _dnsLock = new object();

        // Time-windowed burst detection (N exits within T). The exact same exit event might fire more than once! so we don't trigger it until more than once event is detected
        private const int BurstExitThreshold = 3;  // N
        private static readonly TimeSpan BurstWindow = TimeSpan.FromSeconds(10); // T

        // (E.g If 4 processes are detected quicker than 10 seconds, then a cooldown flag is set for 60 seconds)
        private static readonly Queue<DateTime> _dnsExitTimes = new Queue<DateTime>();

        // --- Respawn cadence controls (prevents infinite/boot loops) ---
        private static int _dnsRespawnCount = 0;
        /// <summary>
        /// The earliest UTC time a respawn may run. It only moves later while gated and is reset to
        /// MinValue after a successful respawn.
        /// </summary>
        private static DateTime _dnsNextAllowedRespawnUtc = DateTime.MinValue;
        /// <summary>
        /// Once set, this flag is never cleared by this class, so respawning stays off until the
        /// process restarts.
        /// </summary>
        private static bool _dnsRespawnDisabled = false;
        
        // (IF the process is respawned more than 3 times quicker than 10 seconds between each respawn, then the 5 minute cooldown is triggered.
        // If the process is respawned more than 6 times quicker than 10 seconds between each respawn, then the respawn is disabled (protects against infinite loop and boot loop)
        private const int MaxRespawns = 6; // after this, stop respawning

        // (T) - between each respawn. If less than 10 seconds, add cooldown of one minute (to disable accidental respawn bursts)
        private static readonly TimeSpan CooldownAfterBurst = TimeSpan.FromSeconds(60); //  - (i.e. if a burst (3 processes spawning too quick) then cooldown for 60 seconds)

        // After 3 respawns during a burst, cooldown for 5 minutes
        private static readonly TimeSpan CooldownAfter3Respawns = TimeSpan.FromSeconds(300);

        // If there are no exits for 10 minutes, reset counter and cooldown (if a user manually start/stops the process, we shouldn't disable respawn)
        private static readonly TimeSpan NoExitResetWindow = TimeSpan.FromMinutes(10);
        /// <summary>
        /// MinValue means no exit has been seen yet, which keeps the quiet-reset check from firing
        /// on the first exit.
        /// </summary>
        private static DateTime _dnsLastExitUtc = DateTime.MinValue;

        #endregion

        #region ------------------- Start & Stop functions -------------------
        public static void SetDNStoLocal()
        {
            try
            {
                LogFunctions.Log("DEBUG", "Started SetDNStoLocal()", ConsoleColor.Yellow);

                // Compute ordered list once
                var serverList = new[] { "127.0.0.1", primaryDns, secondaryDns }
                    .Where(s => !string.IsNullOrWhiteSpace(s))
                    .Distinct(StringComparer.OrdinalIgnoreCase)
                    .ToArray();

                // Options used for namespace connection
                var scope = new ManagementScope(
                    path: @"\\.\root\cimv2",
                    options: new ConnectionOptions
                    {
                        // For local queries these impersonation/auth settings can be left at defaults,
                        // but we keep EnablePrivileges on to allow the method call.
                        EnablePrivileges = true
                    });
                scope.Connect();

                var query = new ObjectQuery("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled=True");

                using (var searcher = new ManagementObjectSearcher(scope, query))
                using (var adapters = searcher.Get())
                {
                    foreach (ManagementObject nic in adapters)
                    {
                        // The first non-null of Description or Caption is cast directly to string.
                        var caption = (string)(nic["Description"] ?? nic["Caption"] ?? "unknown");

                        // Failures are caught per adapter, so one failing NIC does not stop the
                        // others from being updated.
                        try
                        {
                            // Optional: check presence of a gateway (not strictly necessary)
                            bool hasGateway = false;
                            try
                            {
                                var gws = nic["DefaultIPGateway"] as string[];
                                hasGateway = gws != null && gws.Length > 0;
                            }
                            catch { /* ignore */ }

                            // 1) Set DNS server search order
                            var p1 = nic.GetMethodParameters("SetDNSServerSearchOrder");
                            p1["DNSServerSearchOrder"] = serverList;
                            var r1 = nic.InvokeMethod("SetDNSServerSearchOrder", p1, null);

                            // A missing result is treated as return code 0 in the log. Nonzero
                            // codes are logged but not treated as errors.
                            uint rc1 = (uint)(r1?["ReturnValue"] ?? 0u);
                            LogFunctions.Log("DEBUG", $"SetDNSServerSearchOrder [{caption}] rc={rc1} (hasGateway={hasGateway})", ConsoleColor.White);

                            // 2) Enable SIMULTANEOUS dynamic DNS registration
                            var p2 = nic.GetMethodParameters("SetDynamicDNSRegistration");
                            p2["FullDNSRegistrationEnabled"] = true;   // 'Set the dynamic DNS registration for all adapters'
                            var r2 = nic.InvokeMethod("SetDynamicDNSRegistration", p2, null);

                            uint rc2 = (uint)(r2?["ReturnValue"] ?? 0u);
                            LogFunctions.Log("DEBUG", $"SetDynamicDNSRegistration [{caption}] rc={rc2}", ConsoleColor.White);

                        }
                        catch (Exception exNic)
                        {
                            LogFunctions.Log("ERROR", $"SetDNStoLocal: [{caption}] {exNic.Message}", ConsoleColor.White);
                        }
                    }
                }

                LogFunctions.Log("DEBUG", "SetDNStoLocal() finished.", ConsoleColor.Yellow);
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "Error setting DNS to local DNS server: " + ex.Message, ConsoleColor.White);
            }
        }

        /// <summary>
        /// Restores the user's own servers on every IP-enabled adapter. If neither is configured,
        /// adapters keep whatever they have, loopback included.
        /// </summary>
        public static void SetDNStoCustom()
        {
            try
            {
                ConsoleLogger.ConsoleLog("Started SetDNStoCustom()", ConsoleColor.Yellow);

                // --- Build ordered DNS server list ---
                // Defaults are primaryDns/secondaryDns read from config at service start & updated via IPC
                var dnsToSet = new List<string>(2);
                if (!string.IsNullOrWhiteSpace(primaryDns)) dnsToSet.Add(primaryDns);
                if (!string.IsNullOrWhiteSpace(secondaryDns)) dnsToSet.Add(secondaryDns);

                if (dnsToSet.Count == 0)
                {
                    LogFunctions.Log("DEBUG", "SetDNStoCustom: no changes needed; skipping.", ConsoleColor.Red);
                    return;
                }

                using (var searcher = new ManagementObjectSearcher(@"root\cimv2",
                    "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled=True"))
                using (var nics = searcher.Get())
                {
                    foreach (ManagementObject nic in nics)
                    {
                        try
                        {
                            // Current list from the adapter
                            string[] current = nic["DNSServerSearchOrder"] as string[];

                            // 1) If 127.0.0.1 (or generally any loopback) is present, replace it.
                            bool containsLoopback = current != null && current.Any(s =>
                                s != null && (s.Equals("127.0.0.1", StringComparison.OrdinalIgnoreCase)
                                           || s.Equals("::1", StringComparison.OrdinalIgnoreCase)));

                            // 2) Only change if current value isn't already exactly the same as desired
                            bool currentEquals = current != null && current.Length == dnsToSet.Count &&
                                                 current.SequenceEqual(dnsToSet, StringComparer.OrdinalIgnoreCase);

                            // Adapters that already match are left alone, which avoids needless
                            // writes that would raise change events.
                            if (containsLoopback || !currentEquals)
                            {
                                // This overload passes the arguments positionally in the order of
                                // the WMI method's parameters.
                                nic.InvokeMethod("SetDNSServerSearchOrder", new object[] { dnsToSet.ToArray() });
                                nic.InvokeMethod("SetDynamicDNSRegistration", new object[] { true });
                            }
                        }
                        catch (Exception ex)
                        {
                            LogFunctions.Log("ERROR", "SetDNStoCustom: adapter update failed: " + ex.Message, ConsoleColor.Red);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "Error Setting DNS to Custom Entries: " + ex.Message, ConsoleColor.Red);
            }
        }

        /// <summary>
        /// The watcher is stopped before DNS is set back to custom servers. Otherwise the watcher
        /// would see the change and restore loopback.
        /// </summary>
        public static void StopDNSServer()
        {
            try
            {
                StopDnsIfRunning();
                LogFunctions.Log("INFO", "DNS Server: Disabled", ConsoleColor.Yellow);
                DnsWatcher.StopDnsEntriesWatcher();
                SetDNStoCustom();
                isDNSServerRunning = false;
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "Could not StopDNSServer - " + ex.Message, ConsoleColor.Red);
            }
        }

        public static void StopDnsIfRunning()
        {
            lock (_dnsLock)
            {
                // A pending respawn is cancelled. The process is unsubscribed before it is killed,
                // so its exit schedules no respawn, then disposed.
                _dnsRespawnCts?.Cancel();
                if (_dnsProc == null) return;

                try { _dnsProc.Exited -= OnDnsExited; } catch { }
                try { if (!_dnsProc.HasExited) _dnsProc.Kill(); } catch { }
                try { _dnsProc.Dispose(); } catch { }

                _dnsProc = null;
            }
        }

        #endregion

        #region ------------------- String functions  -------------------
        /// <summary>
        /// Produces hosts-file style lines, one per ';'-separated domain, all mapped to loopback.
        /// Empty or null input gives "".
        /// </summary>
        public static string BlockDomains(string strdomains)
        {
            try
            {
                var sb = new System.Text.StringBuilder();
                var arrdomains = (strdomains ?? string.Empty).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                foreach (var d in arrdomains)
                {
                    sb.Append("127.0.0.1 ")
                      .Append(d)
                      .Append(Environment.NewLine);
                }
                return sb.ToString();
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "Error in BlockDomains - " + ex.Message, ConsoleColor.Red);
                return string.Empty;
            }
        }
        #endregion
        #region ------------------- DNS Runtime Monitor & Respawn Process -------------------

        private static DateTime Max(DateTime a, DateTime b) => a > b ? a : b;


        /// <summary>
        /// Register an exit and (if appropriate) schedule a respawn with gating.
        /// </summary>
        public static void ScheduleDnsRespawn(bool selfReload = false)
        {
            TimeSpan delay;
            CancellationToken token;
            var now = DateTime.UtcNow;

            lock (_dnsLock)
            {
                if (_dnsRespawnDisabled)
                {
                    ConsoleLogger.ConsoleLog("Respawn disabled after too many attempts.", ConsoleColor.Yellow);
                    return;
                }

                // Quiet reset: if there are no exits for NoExitResetWindow,
                // clear burst window, respawn counter, and cooldown so future respawns are fast again.
                if (_dnsLastExitUtc != DateTime.MinValue && (now - _dnsLastExitUtc) >= NoExitResetWindow)
                {
                    _dnsRespawnCount = 0;
                    _dnsExitTimes.Clear();
                    _dnsNextAllowedRespawnUtc = DateTime.MinValue;
                    ConsoleLogger.ConsoleLog("No exits for 10 minutes; respawn counters reset.", ConsoleColor.Yellow);
                }

                _dnsLastExitUtc = now;

                // Track this exit
                _dnsExitTimes.Enqueue(now);
                // Drops exits older than BurstWindow. Example: exits at 0s, 3s and 12s leave {3s,
                // 12s} when evaluated at 12s.
                while (_dnsExitTimes.Count > 0 && (now - _dnsExitTimes.Peek()) > BurstWindow)
                    _dnsExitTimes.Dequeue();

                bool inBurstMode = _dnsExitTimes.Count > BurstExitThreshold;

                if (inBurstMode)
                    _dnsNextAllowedRespawnUtc = Max(_dnsNextAllowedRespawnUtc, now + CooldownAfterBurst);

                // Stacks the longer 5-minute cooldown once 3 or more respawns have already
                // happened. Max keeps whichever gate is later.
                if (inBurstMode && _dnsRespawnCount >= 3)
                    _dnsNextAllowedRespawnUtc = Max(_dnsNextAllowedRespawnUtc, now + CooldownAfter3Respawns);

                // Checked after the cooldowns are applied. The 7th scheduling call after 6 counted
                // respawns disables respawning for good.
                if (_dnsRespawnCount >= MaxRespawns)
                {
                    _dnsRespawnDisabled = true;
                    ConsoleLogger.ConsoleLog("Reached maximum respawn attempts; not respawning anymore here.", ConsoleColor.Red);
                    return;
                }

                delay = _dnsNextAllowedRespawnUtc > now ? _dnsNextAllowedRespawnUtc - now : TimeSpan.Zero;

                // Cancel any prior pending respawn
                _dnsRespawnCts?.Cancel();
                _dnsRespawnCts?.Dispose();
                _dnsRespawnCts = new CancellationTokenSource();
                token = _dnsRespawnCts.Token;
            }

            // The lambda keeps this schedule's token, so a later schedule or a stop cancels it.
            _ = Task.Run(async () =>
            {
                try
                {
                    if (delay > TimeSpan.Zero)
                        await Task.Delay(delay, token).ConfigureAwait(false);

                    lock (_dnsLock)
                    {
                        // Service might have asked DNS to stop while we waited
                        if (_dnsRespawnDisabled || token.IsCancellationRequested) return;
                        // If the gate was pushed later while this task waited, it exits and leaves
                        // the respawn to the schedule that moved it.
                        if (DateTime.UtcNow < _dnsNextAllowedRespawnUtc) return; // moved again by someone else
                    }

                    RespawnDnsProcess(selfReload);
                }
                catch (OperationCanceledException)
                {
                    // superseded by another schedule
                }
            });
        }


        public static void OnDnsExited(object sender, EventArgs e)
        {
            var p = (Process)sender;

            int pid = -1, exit = -1;
            try { pid = p.Id; } catch { }
            try { exit = p.ExitCode; } catch { }

            LogFunctions.Log("DEBUG", "DNS exited (PID " + (pid > 0 ? pid.ToString() : "?") + ", Exit " + (exit >= 0 ? exit.ToString() : "?") + ").");

            lock (_dnsLock)
            {
                try { p.Exited -= OnDnsExited; } catch { }
                // Only the tracked process is cleared. An exit from an older, already replaced
                // process must not null the current one.
                if (ReferenceEquals(_dnsProc, p))
                {
                    try { _dnsProc.Dispose(); } catch { }
                    _dnsProc = null;
                }
            }

            // Exit code 2000 is treated as a self-reload. The respawn then resets the counter
            // instead of adding to it.
            if(exit == 2000)
            {
                ScheduleDnsRespawn(true);
                return;
            }
            // Respect stop/has-exited check, then respawn (or not)
            ScheduleDnsRespawn(false);
        }

        /// <summary>
        /// Runs without _dnsLock. The old process is only unsubscribed and disposed, not killed.
        /// </summary>
        public static void StartDNS(string dnsExePath)
        {
            // Guard against double-subscription
            if (_dnsProc != null)
            {
                try { _dnsProc.Exited -= OnDnsExited; } catch { }
                try { _dnsProc.Dispose(); } catch { }
                _dnsProc = null;
            }

            var psi = new ProcessStartInfo
            {
                FileName = dnsExePath,
                UseShellExecute = false,
                CreateNoWindow = true,
                WorkingDirectory = Path.GetDirectoryName(dnsExePath)
            };

            var p = new Process { StartInfo = psi, EnableRaisingEvents = true };
            p.Exited += OnDnsExited;

            // On failure the Exited subscription stays on the local process and _dnsProc stays
            // null.
            if (!p.Start())
            {
                LogFunctions.Log("ERROR", "Failed to start pririrex.dns.exe");
                return;
            }

            _dnsProc = p;
            LogFunctions.Log("DEBUG", $"DNS started (PID {p.Id})", ConsoleColor.Yellow);
        }

        private static void RespawnDnsProcess(bool selfReload = false)
        {
            string dnsExe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pririrex.dns.exe");
            if (!File.Exists(dnsExe))
            {
                ConsoleLogger.ConsoleLog("pririrex.dns.exe not found; cannot respawn.", ConsoleColor.Red);
                return;
            }
            else if(MibeNix.CommonLib.ProcessUtil.IsProcessRunning("pririrex.dns")) // This should never happen, but was used for debugging
            {
                ConsoleLogger.ConsoleLog("pririrex.dns.exe already running; skipping respawn.", ConsoleColor.Yellow);
                return;
            }

            try
            {

                StartDNS(dnsExe);

                // A self-reload resets the counter, and clearing the gate lets the next exit
                // respawn immediately unless burst rules apply.
                lock (_dnsLock)
                {
                    if (!selfReload)
                    {
                        _dnsRespawnCount++;
                    }
                    else
                    {
                        _dnsRespawnCount = 0; // reset on clean self-relaunch
                    }
                    _dnsNextAllowedRespawnUtc = DateTime.MinValue;
                }

                ConsoleLogger.ConsoleLog($"pririrex.dns.exe respawned (attempt #{_dnsRespawnCount}).", ConsoleColor.Yellow);
            }
            catch (Exception ex)
            {
                ConsoleLogger.ConsoleLog("Failed to respawn pririrex.dns.exe: " + ex.Message, ConsoleColor.Red);
            }
        }
        #endregion

    }
}
