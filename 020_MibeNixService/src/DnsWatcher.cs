/*
 * Watches the registry tree of per-interface TCP/IP settings through WMI and puts local DNS back
 * when an adapter loses 127.0.0.1. Start creates the watcher and takes a baseline snapshot, and
 * Stop detaches it. Each change event rereads every interface's "NameServer|DhcpNameServer" pair
 * and diffs it against the last snapshot. If a changed adapter lacks loopback, the class calls
 * Dns.SetDNStoLocal. A 5-second cooldown and an interlocked flag keep that call from repeating
 * while its own registry writes raise further events.
 */
using MibeNix.LogManager;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using System.Net.NetworkInformation;

namespace MibeNix.Service
{
    public static class DnsWatcher
    {
        #region ------------------- Variables -------------------
        /// <summary>
        /// Serializes Start and Stop only; the event handler and the fix path never take this lock.
        /// </summary>
        private static readonly object _watcherLock = new object();
        /// <summary>
        /// Null while not watching; Start returns early when it is set, so repeated starts do
        /// nothing.
        /// </summary>
        private static ManagementEventWatcher _dnsTreeWatcher;

        /// <summary>
        /// Maps each interface GUID subkey name to "NameServer|DhcpNameServer" with
        /// case-insensitive keys; it is replaced whole after every event.
        /// </summary>
        private static Dictionary<string, string> _lastDnsSnapshot = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Holds 0 or 1 through Interlocked; 1 means a fix is running, so overlapping events skip
        /// instead of stacking calls.
        /// </summary>
        private static long _dnsFixInProgress = 0;
        private static DateTime _lastDnsFixUtc = DateTime.MinValue;
        /// <summary>
        /// Timed from the last fix that called SetDNStoLocal: a fix at t=0 makes an event at t=3s
        /// skip, and one at t=5s may proceed.
        /// </summary>
        private static readonly TimeSpan FixCooldown = TimeSpan.FromSeconds(5);
        #endregion

        #region ------------------- WMI Services -------------------

        public static void StartDnsEntriesWatcher()
        {
            lock (_watcherLock)
            {
                if (_dnsTreeWatcher != null) return;

                // RegistryTreeChangeEvent is served from the root\default namespace, not
                // root\cimv2.
                var scope = new ManagementScope(@"\\.\root\default");
                scope.Connect();

                // Watch IPv4 Interfaces tree for changes; name servers are values under each GUID subkey.
                var q = new WqlEventQuery(
                    "SELECT * FROM RegistryTreeChangeEvent " +
                    "WHERE Hive='HKEY_LOCAL_MACHINE' " +
                    @"AND RootPath='SYSTEM\\CurrentControlSet\\Services\\Tcpip\\Parameters\\Interfaces'");

                _dnsTreeWatcher = new ManagementEventWatcher(scope, q);
                // The handler is attached before Start so the first event after starting is not
                // lost.
                _dnsTreeWatcher.EventArrived += OnDnsRegistryChanged;
                _dnsTreeWatcher.Start();

                // The baseline lets the first event diff against real values; against the initial
                // empty dictionary every GUID would count as changed.
                _lastDnsSnapshot = GetDnsSnapshot();

                LogFunctions.Log("INFO", "Started DNS Entries Watcher", ConsoleColor.Yellow);
            }
        }

        public static void StopDnsEntriesWatcher()
        {
            lock (_watcherLock)
            {
                var w = _dnsTreeWatcher;
                // The field is cleared before teardown, so a later Start can build a new watcher
                // even if Stop or Dispose throws below.
                _dnsTreeWatcher = null;

                if (w == null) return;

                try { w.EventArrived -= OnDnsRegistryChanged; } catch { }
                try { w.Stop(); } catch { }
                try { w.Dispose(); } catch { }

                LogFunctions.Log("INFO", "Stopped DNS Entries Watcher", ConsoleColor.Yellow);
            }
        }

        #endregion

        #region ------------------- Monitors -------------------

        private static void OnDnsRegistryChanged(object sender, EventArrivedEventArgs e)
        {
            // The WMI event carries no values, so the whole tree is reread and diffed to find the
            // adapters involved.
            var newSnapshot = GetDnsSnapshot();
            var changed = GetChangedGuids(_lastDnsSnapshot, newSnapshot).ToList();

            // An event with an empty diff also yields false here, so it too leads to a fix
            // attempt, subject to the cooldown.
            bool alreadyLocal = ContainsLocalDnsFor(newSnapshot, changed);
            if (!alreadyLocal)
                TryFixDnsOncePerCooldown(newSnapshot, changed);

            // The snapshot advances even when the fix was skipped or failed.
            _lastDnsSnapshot = newSnapshot;
        }

        private static void TryFixDnsOncePerCooldown(Dictionary<string, string> snapshot, IList<string> changedGuids)
        {
            var now = DateTime.UtcNow;
            // The cooldown is checked before the in-progress flag is taken, so a skip here leaves
            // the flag untouched.
            if (now - _lastDnsFixUtc < FixCooldown) return;

            // Single-flight guard
            if (System.Threading.Interlocked.Exchange(ref _dnsFixInProgress, 1L) == 1) return;


            // The flag is held from here on, and finally releases it on every path, including the
            // early return below.
            try
            {
                    // The registry is reread because the event's snapshot may be stale by the time
                    // the guard is passed.
                    var refreshed = GetDnsSnapshot();
                    if (ContainsLocalDnsFor(refreshed, changedGuids)) return; // resolved by the time we get here

                    LogFunctions.Log("DEBUG", "127.0.0.1 not present on changed adapter(s). Restoring local DNS...", ConsoleColor.Yellow);

                    Dns.SetDNStoLocal();
                    // Stamped only on the path that called SetDNStoLocal; the early return above
                    // leaves the cooldown clock unchanged.
                    _lastDnsFixUtc = DateTime.UtcNow;
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", $"Failed to set DNS to local: {ex.Message}", ConsoleColor.Red);
            }
            finally
            {
                System.Threading.Interlocked.Exchange(ref _dnsFixInProgress, 0);
            }
        }

        private static Dictionary<string, string> GetDnsSnapshot()
        {
            var snapshot = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

            var baseKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64);

            using (var ifaces = baseKey.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\Interfaces"))
            {
                // A missing Interfaces key yields an empty snapshot, so every earlier GUID later
                // diffs as changed.
                if (ifaces == null) return snapshot;

                foreach (var guid in ifaces.GetSubKeyNames())
                {
                    using (var sub = ifaces.OpenSubKey(guid))
                    {
                        if (sub == null) { continue; }
                        string ns = sub.GetValue("NameServer") as string ?? string.Empty;
                        string dhcp = sub.GetValue("DhcpNameServer") as string ?? string.Empty;
                        LogFunctions.Log("DEBUG", ns + "|" + dhcp + ";");
                        snapshot[guid] = ns + "|" + dhcp;
                    }
                }
            }

            return snapshot;
        }

        private static IEnumerable<string> GetChangedGuids(Dictionary<string, string> oldSnap, Dictionary<string, string> newSnap)
        {
            // A null new snapshot yields no GUIDs, and ContainsLocalDnsFor then returns false.
            if (newSnap == null) yield break;

            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            if (oldSnap != null)
            {
                foreach (var k in oldSnap.Keys) seen.Add(k);
            }
            // Keys from both snapshots are unioned, so added and removed adapters also count as
            // changed; the missing side compares as null.
            foreach (var k in newSnap.Keys) seen.Add(k);

            foreach (var k in seen)
            {
                string oldVal = null;
                string newVal = null;

                if (oldSnap != null) oldSnap.TryGetValue(k, out oldVal);
                newSnap.TryGetValue(k, out newVal);

                // The compare is ordinal and case-sensitive on the combined string, so a reordered
                // server list also counts as a change.
                if (!string.Equals(oldVal, newVal, StringComparison.Ordinal))
                    yield return k;
            }
        }

        /// <summary>
        /// True when every changed adapter still in the snapshot lists loopback (and there is at
        /// least one); one without it needs the fix.
        /// </summary>
        private static bool ContainsLocalDnsFor(Dictionary<string, string> snapshot, IEnumerable<string> guids)
        {
            if (snapshot == null) return false;
            bool any = false;

            foreach (var g in guids)
            {
                // A GUID no longer in the snapshot is skipped, neither passing nor failing the
                // check.
                if (!snapshot.TryGetValue(g, out var combined) || combined == null)
                    continue;

                // snapshot value format is "NameServer|DhcpNameServer"
                var parts = combined.Split(new[] { '|' }, 2);
                var ns = parts.Length > 0 ? parts[0] : string.Empty;
                var dhcp = parts.Length > 1 ? parts[1] : string.Empty;

                if (!StringListHasIp(ns, "127.0.0.1") && !StringListHasIp(dhcp, "127.0.0.1"))
                    return false;
                any = true;
            }
            // Returns false when no GUID was checked, which is how an empty diff leads to a fix.
            return any;
        }

        private static bool StringListHasIp(string list, string ip)
        {
            if (string.IsNullOrEmpty(list)) return false;
            var parts = list.Split(new[] { ',', ';', ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < parts.Length; i++)
            {
                var v = parts[i].Trim();
                if (string.Equals(v, ip, StringComparison.OrdinalIgnoreCase))
                    return true;
            }
            return false;
        }
        #endregion

    }
}
