using System;
using System.Diagnostics;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using Microsoft.Win32;

namespace MibeNix.Installer.TempFunctions
{
    /// <summary>
    /// The legacy ValneLin product had Windows start pririrex.notify.exe in place of blocked
    /// programs, through Image File Execution Options "Debugger" values.
    /// </summary>
    public static class IFEOLegacyCleanup
    {
        const string IfeoKey = @"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Image File Execution Options";

        /// <summary>
        /// Removes every Debugger value that names pririrex, and the program's key with it when
        /// nothing else is left in it.
        /// </summary>
        public static void CleanupLegacyIFEOEntries()
        {
            using (var ifeo = Registry.LocalMachine.OpenSubKey(IfeoKey, true))
            {
                if (ifeo == null) return;
                foreach (string program in ifeo.GetSubKeyNames())
                {
                    bool empty;
                    using (var key = ifeo.OpenSubKey(program, true))
                    {
                        if (key == null || !(key.GetValue("Debugger") is string debugger) || debugger.IndexOf("pririrex", StringComparison.OrdinalIgnoreCase) < 0)
                            continue;
                        key.DeleteValue("Debugger");
                        empty = key.ValueCount == 0 && key.SubKeyCount == 0;
                    }
                    if (empty) ifeo.DeleteSubKey(program, false);
                }
            }
        }
    }

    public static class FolderDaclReset
    {
        /// <summary>
        /// Deletes a folder that the legacy product locked down: takes ownership of it and resets
        /// its access lists to the inherited ones (takeown, icacls /reset), clears read-only marks,
        /// and deletes it, up to the given number of attempts a second apart; the last failure is
        /// thrown.
        /// </summary>
        public static void ForceDeleteFolder(string path, int attempts)
        {
            for (int attempt = 1; Directory.Exists(path); attempt++)
            {
                Run("takeown.exe", $"/f \"{path}\" /r /d y");
                Run("icacls.exe", $"\"{path}\" /reset /t /c /q");
                try
                {
                    foreach (string file in Directory.GetFiles(path, "*", SearchOption.AllDirectories))
                        File.SetAttributes(file, FileAttributes.Normal);
                    Directory.Delete(path, true);
                }
                catch (Exception) when (attempt < attempts)
                {
                    Thread.Sleep(1000);
                }
            }
        }

        internal static void Run(string program, string arguments)
        {
            try
            {
                using (var process = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, CreateNoWindow = true }))
                    process.WaitForExit(60000);
            }
            catch (Exception) { }   // the delete that follows tells whether it was needed
        }
    }

    public static class RegUnlocker
    {
        /// <summary>
        /// Deletes an HKLM key whose access list shuts out administrators: makes the
        /// Administrators group its owner, grants Administrators and SYSTEM full access through
        /// regini (codes 1 and 17), then deletes the key with its subkeys. A key that does not
        /// exist is left as it is.
        /// </summary>
        public static void TakeOwnershipThenAclViaReginiAndDelete(string subKey)
        {
            try
            {
                using (var key = Registry.LocalMachine.OpenSubKey(subKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.TakeOwnership))
                {
                    if (key == null) return;
                    var security = new RegistrySecurity();
                    security.SetOwner(new SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, null));
                    key.SetAccessControl(security);
                }
            }
            catch (Exception) { }   // already owned, or not allowed: regini and the delete tell

            string script = Path.Combine(Path.GetTempPath(), "regini-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(script, $"\\Registry\\Machine\\{subKey} [1 17]\r\n");
            try { FolderDaclReset.Run("regini.exe", $"\"{script}\""); }
            finally { File.Delete(script); }

            Registry.LocalMachine.DeleteSubKeyTree(subKey, false);
        }
    }
}
