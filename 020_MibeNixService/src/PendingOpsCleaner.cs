/*
 * Reads the Session Manager's PendingFileRenameOperations multi-string value and rebuilds it
 * without the matching pairs. The value is written back only when at least one pair was dropped.
 * Errors are logged and never rethrown.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;

namespace MibeNix.Service
{
    /// <summary>
    /// Strips pending boot-time file rename or delete pairs that mention "Pririrex" in either path,
    /// and leaves all other pairs untouched.
    /// </summary>
    public static class PendingOpsCleaner
    {
        public static void RemovePririrexEntries()
        {
            // Picks the registry view from the OS bitness, not the process bitness.
            var view = Environment.Is64BitOperatingSystem
                ? RegistryView.Registry64
                : RegistryView.Registry32;

            try
            {
                using (var hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view))
                using (var smKey = hklm.OpenSubKey(
                    @"SYSTEM\CurrentControlSet\Control\Session Manager", writable: true))
                {
                    // A missing Session Manager key means there is nothing to clean.
                    if (smKey == null) return;

                    // Returns when the value is absent, is not a multi-string, or is empty.
                    if (!(smKey.GetValue("PendingFileRenameOperations") is string[] ops) || ops.Length == 0)
                        return;

                    // PendingFileRenameOperations = pairs: [src1, dst1, src2, dst2, ...]
                    var newOps = new List<string>(ops.Length);

                    // Walks the entries in steps of two; with an odd count the last source has a
                    // null destination.
                    for (int i = 0; i < ops.Length; i += 2)
                    {
                        string src = ops[i] ?? string.Empty;
                        // Null entries become empty strings, so a pair with an empty destination
                        // stays intact when it is kept.
                        string dst = (i + 1 < ops.Length) ? (ops[i + 1] ?? string.Empty) : null;

                        // The match is a case-insensitive substring test, e.g.
                        // "C:\Tools\PRIRIREX\a.dll" matches.
                        bool matches =
                            src.IndexOf("Pririrex", StringComparison.OrdinalIgnoreCase) >= 0 ||
                            (dst != null && dst.IndexOf("Pririrex", StringComparison.OrdinalIgnoreCase) >= 0);

                        // If it doesn't match Pririrex, keep this pair
                        if (!matches)
                        {
                            newOps.Add(src);
                            // A trailing unpaired entry is kept on its own.
                            if (dst != null) newOps.Add(dst);
                        }
                    }

                    // If nothing changed, don't touch the registry
                    if (newOps.Count == ops.Length) return;

                    // The count check above works because kept pairs add exactly as many entries
                    // as they had, so only a dropped pair shortens the list.
                    smKey.SetValue(
                        "PendingFileRenameOperations",
                        newOps.ToArray(),
                        RegistryValueKind.MultiString);
                }
            }
            catch (Exception ex)
            {
                // Failures such as missing write access are logged as a message plus full details,
                // and the method returns normally.
                LogManager.LogFunctions.Log("ERROR", ex.Message);
                LogManager.LogFunctions.Log("DEBUG", ex.ToString());
            }
        }

    }
}
