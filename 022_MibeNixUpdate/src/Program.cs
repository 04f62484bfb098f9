/*
 * Swaps a staged release into place for a Windows service and rolls it back if the service fails a
 * health check. Main renames the install folder's 'current' to 'previous' and moves the staging
 * folder in as 'current'. It then restarts the service and sends a HealthCheck call over a named
 * pipe through PipeClient. An unhealthy answer stops the service, lets revertChanges put
 * 'previous' back and start it, and appends the staging folder's name to quarantined.txt; the exit
 * code reports which step failed.
 */
using MibeNix.Update.IPC;
using System;
using System.IO;
using System.IO.Pipes;
using System.ServiceProcess;
using System.Runtime.InteropServices;
using System.Threading;

namespace MibeNix.Update
{
    internal static class Program
    {
        /// <summary>
        /// The steps depend on their order, since each rename assumes the previous one succeeded.
        /// Later failure paths try to leave the service running on whatever sits in 'current'; an
        /// exception reaching the outer catch does not.
        /// </summary>
        private static int Main(string[] args)
        {
            try
            {
                // Exit codes: 0 success, 1 general or move failure, 2 bad arguments, 3 to 5
                // missing folders, 6 health check or IPC failure (rolled back).
                if (args.Length < 2)
                {
                    Logger.error("Invalid arguments. Expected: <installFolder> <stagingFolder>");
                    return 2;
                }

                // Trim strips quote characters only at either end, so a quoted C:\App argument
                // becomes C:\App.
                string installFolder = args[0].Trim('"');
                string stagingFolder = args[1].Trim('"');
                // 'current' and 'previous' are fixed subfolders of the install folder. Staging may
                // sit anywhere; its last path segment is later used as the version number.
                string currentFolder = Path.Combine(installFolder, "current");
                string previousFolder = Path.Combine(installFolder, "previous");

                if (!Directory.Exists(installFolder)) { Logger.error("Install folder not found."); return 3; }
                if (!Directory.Exists(stagingFolder)) { Logger.error("Staging folder not found."); return 4; }
                if (!Directory.Exists(currentFolder)) { Logger.error("'current' folder not found."); return 5; }

                Logger.WriteInfo("Starting update process.");
                Logger.debug($"Install:  {installFolder}");
                Logger.debug($"Current:  {currentFolder}");
                Logger.debug($"Previous: {previousFolder}");
                Logger.debug($"Staging:  {stagingFolder}");

                Logger.debug($"Waiting for any locks to release (10 seconds)...");
                // This pause always runs before any folder is touched, so even a successful run
                // takes at least 25 seconds of sleeps.
                System.Threading.Thread.Sleep(10000);

                // Delete previous before renaming current (In case of UAC prompt)
                SafeDeleteDir(previousFolder);

                Logger.debug("Renaming 'current' to 'previous' ...");
                // Default retry is 20 attempts 250 ms apart: at most 19 pauses, about 4.75 s.
                bool c2p = RetryMoveDirectory(currentFolder, previousFolder);
                if (!c2p)
                {
                    Logger.error("Failed to rename 'current' to 'previous' in update attempt.");
                    // The rename did not succeed, so there is nothing to roll back; the service is
                    // simply started again on whatever 'current' holds.
                    startService();
                    return 1;
                }
                Logger.debug("Renamed 'current' to 'previous'.");
                Logger.debug("Renaming 'staging' to 'current' ...");
                EnsureDirectoryExists(installFolder);
                // 10 attempts 200 ms apart give at most 9 pauses, 1.8 s.
                bool s2c = RetryMoveDirectory(stagingFolder, currentFolder, 10, 200);
                if (!s2c)
                {
                    Logger.error("Failed to rename 'staging' to 'current' in update attempt.");
                    // Both branches exit with 1; only a missing 'current' leads to moving
                    // 'previous' back.
                    if (!Directory.Exists(currentFolder))
                    {
                        Logger.error("'current' folder not found after rename attempt.");
                        revertChanges(currentFolder, previousFolder);
                        return 1;
                    }
                    else
                    {
                        // 'current' exists, so it is possible that 's2c.' folder got renamed
                        startService();
                        return 1;
                    }
                }
                Logger.debug("Renamed 'staging' to 'current'.");

                Logger.debug($"Starting the service...");
                // The same name is repeated in startService, and both must match for restart and
                // rollback to act on one service.
                string serviceName = "PririRex.Service";
                // Small delay to allow service to start fully
                System.Threading.Thread.Sleep(5000);
                try
                {
                    using (var sc = new ServiceController(serviceName))
                    {
                        var status = sc.Status;
                        // A running or starting service is stopped first; the wait below, also for
                        // one already stopping, keeps Start from throwing on a service not yet
                        // stopped.
                        if (status != ServiceControllerStatus.Stopped && status != ServiceControllerStatus.StopPending)
                        {
                            Logger.debug("Stopping the service...");
                            sc.Stop();
                        }

                        // If Stopped isn't reached within 30 s, WaitForStatus throws. Like an
                        // error from Start, that lands in the general catch below, and the run
                        // continues to the health check.
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30));
                        Logger.debug("Starting the service...");
                        sc.Start();
                        sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
                    }
                }
                catch (InvalidOperationException ex) when (ex.InnerException is System.ComponentModel.Win32Exception)
                {
                    // not installed
                    Logger.error($"Service '{serviceName}' not installed.");
                }
                catch (Exception ex)
                {
                    // A failed restart is only logged; the health check then decides whether the
                    // new release stays.
                    Logger.error($"Failed to restart service '{serviceName}': {ex.Message}");
                }
                // sleep to allow service to fully start
                System.Threading.Thread.Sleep(10000);
                Logger.debug("Performing IPC call to ensure service is healthy...");
                var ipcName = "ValneLinPririRexService";
                // The pipe name must match the one the service listens on; "." connects on the
                // local machine.
                var client = new PipeClient(ipcName, ".");

                PipeResponse resp = null;
                try
                {
                    // This allows 5 s to connect and 30 s for the whole exchange. A timeout or a
                    // missing server throws and is handled by the catch below.
                    resp = client.SendFunctionAsync(
                        functionName: "HealthCheck",
                        args: null,
                        connectTimeoutMs: 5000,
                        operationTimeoutMs: 30000
                    ).GetAwaiter().GetResult(); // <-- GetResult()
                }
                catch (Exception ex)
                {
                    // No health answer counts as unhealthy, so the release is rolled back below.
                    Logger.error(ex, "IPC call failed.");
                    resp = new PipeResponse { Status = "error", Result = "IPC call failed" };
                }

                if (resp == null)
                {
                    Logger.error("No response from pipe.");
                    resp = new PipeResponse { Status = "error", Result = "no response" };
                }

                // Only Result is checked, case-insensitively. "OK" or "ok" pass, while a null
                // Result or the placeholders set above fail, whatever Status says.
                if (!string.Equals(resp.Result, "OK", StringComparison.OrdinalIgnoreCase))
                {
                    Logger.error($"Service not healthy: {resp.Result}");
                    try
                    {
                        using (var sc = new ServiceController(serviceName))
                        {
                            // Only a Running service is stopped here; one still starting or
                            // stopping is left as it is before the rollback.
                            if (sc.Status == ServiceControllerStatus.Running)
                            {
                                Logger.warning("Stopping the service due to health check failure...");
                                sc.Stop();
                                sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.warning($"Failed to stop service '{serviceName}': {ex.Message}");
                        // attempt to remove protection first
                        try
                        {
                            // Errors from this call are only logged; the rollback and quarantine
                            // below run either way.
                            resp = client.SendFunctionAsync(
                                functionName: "RemoveProtection",
                                args: null,
                                connectTimeoutMs: 5000,
                                operationTimeoutMs: 30000
                            ).GetAwaiter().GetResult(); // <-- GetResult()
                        }
                        catch (Exception exx)
                        {
                            Logger.error(exx, $"Failed to stop service with alternative after service stop failure.");
                        }
                    }
                    // Rollback happens before the quarantine check, so it also runs when this
                    // version was already quarantined.
                    revertChanges(currentFolder, previousFolder);
                    var quarantineFile = Path.Combine(installFolder, "quarantined.txt");
                    // For example, a staging path ending in 2.4.1 yields "2.4.1", while a path
                    // ending in a separator yields an empty name.
                    string versionNumber = Path.GetFileName(stagingFolder); // Get the version number from the staging folder name
                    // if the file exists, check if the version number is already in it
                    if (File.Exists(quarantineFile))
                    {
                        var lines = File.ReadAllLines(quarantineFile);
                        // Each whole line is compared, so a line with surrounding spaces does not
                        // count as a match.
                        if (Array.Exists(lines, v => v.Equals(versionNumber, StringComparison.OrdinalIgnoreCase)))
                        {
                            Logger.debug($"Version {versionNumber} is already in quarantine.");
                            return 6; // Already quarantined, skip adding again
                        }
                    }
                    // create a file in the install folder named 'quarantined.txt' and write versionNumber to it (appending if it exists)
                    try
                    {
                        // Appending the name and the newline separately keeps one entry per line,
                        // so ReadAllLines above finds it next time. The file is created if it
                        // doesn't exist.
                        File.AppendAllText(quarantineFile, versionNumber);
                        File.AppendAllText(quarantineFile, Environment.NewLine);
                        Logger.WriteInfo($"Created quarantine file: {quarantineFile}");
                    }
                    catch (Exception ex)
                    {
                        Logger.error(ex, "Failed to create quarantine file.");
                    }
                    return 6; // Return 6 to indicate health check failure and quarantine creation
                }
                else
                {
                    // health check passed, finish update process
                    Logger.WriteInfo("Service is healthy.");
                }

                Logger.WriteInfo("Update completed.");
                return 0;
            }
            catch (Exception ex)
            {
                Logger.error(ex, "Updater failed");
                // Any exception not handled above, such as a failure reading the quarantine file,
                // ends the run with 1 and no service restart.
                return 1; // Return 1 for general failure
            }
        }

        /// <summary>
        /// Removes the new 'current' and moves 'previous' back in its place; the service is started
        /// only if that move succeeds. If both the delete and the tombstone rename fail, 'current'
        /// still exists, every move attempt fails, and 'previous' stays where it is.
        /// </summary>
        private static void revertChanges(string current, string previous)
        {
            Logger.WriteInfo($"Reverting changes...");
            SafeDeleteDir(current);
            bool p2c = RetryMoveDirectory(previous, current, 10, 200);
            if (!p2c)
            {
                Logger.error("Failed to revert 'previous' to 'current'.");
            }
            else
            {
                startService();
                Logger.WriteInfo("Reverted changes.");
            }
        }
        /// <summary>
        /// Starts the service only when it isn't Running and waits up to 30 s. Any error, such as a
        /// missing service or a timeout, is only logged.
        /// </summary>
        private static void startService()
        {
            // Spawn the PririRex.Service if installed and not already running
            Logger.WriteInfo("Starting the service to restore functionality.");
            string serviceName = "PririRex.Service";
            try
            {
                using (var sc = new ServiceController(serviceName))
                {
                    var status = sc.Status;
                    if (status != ServiceControllerStatus.Running)
                    {
                        Logger.debug("Starting the service...");
                        sc.Start();
                        sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.error($"Failed to start service: {ex.Message}");
            }
        }

        /// <summary>
        /// Creates the target's parent on each attempt. IOException and UnauthorizedAccessException
        /// are retried after delayMs until the last attempt, and any other exception fails at once.
        /// With attempts of 0 or less, the loop never runs and the result is false.
        /// </summary>
        static bool RetryMoveDirectory(string from, string to, int attempts = 20, int delayMs = 250)
        {
            for (int i = 1; i <= attempts; i++)
            {
                try
                {
                    var parent = Path.GetDirectoryName(to); if (!String.IsNullOrEmpty(parent)) Directory.CreateDirectory(parent);
                    Directory.Move(from, to);
                    return true;
                }
                catch (IOException ex)
                {
                    if (i == attempts)
                    {
                        Logger.error(ex, $"Failed to move directory '{from}' to '{to}' after {attempts} attempts.");
                        return false; // All attempts exhausted
                    }
                    else
                    {
                        Logger.debug($"RetryMoveDirectory: attempt {i} failed with IOException; retrying in {delayMs}ms");
                        Thread.Sleep(delayMs);
                    }
                }
                catch (UnauthorizedAccessException ex)
                {
                    if (i == attempts)
                    {
                        Logger.error(ex, $"Failed to move directory '{from}' to '{to}' after {attempts} attempts.");
                        return false; // All attempts exhausted
                    }
                    else
                    {
                        Logger.error($"RetryMoveDirectory: attempt {i} failed with UnauthorizedAccessException; retrying in {delayMs}ms");
                        Thread.Sleep(delayMs);
                    }
                }
                catch (Exception ex)
                {
                    Logger.error(ex, $"RetryMoveDirectory: unexpected error moving '{from}' to '{to}'.");
                    return false;
                }
            }

            return false;
        }

        /// <summary>
        /// Tries a recursive delete up to five times, sleeping 150 ms after each failure, the fifth
        /// included, for about 750 ms in all. If every try fails, the folder is renamed to a
        /// sibling like previous.tomb-yyyyMMddHHmmss, freeing the name for the next move. If that
        /// rename also fails, the folder stays and the error is logged.
        /// </summary>
        static void SafeDeleteDir(string dir)
        {
            if (!Directory.Exists(dir)) return;
            for (int i = 0; i < 5; i++)
            {
                try { Directory.Delete(dir, true); Logger.debug($"Deleted directory '{dir}'"); return; }
                catch { Thread.Sleep(150); }
            }
            try
            {
                // can't remove in-use files, so move the directory out of the way
                string tomb = dir + ".tomb-" + DateTime.UtcNow.ToString("yyyyMMddHHmmss");
                Directory.Move(dir, tomb);
                Logger.debug($"Tombstoned directory '{dir}' → '{tomb}'");
            }
            catch (Exception ex) {
                Logger.error(ex, $"Failed to delete or tombstone '{dir}'");
            }
        }

        static void EnsureDirectoryExists(string path)
        {
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
                Logger.debug($"Created directory '{path}'");
            }
        }
    }
}
