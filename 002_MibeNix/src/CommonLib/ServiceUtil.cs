/*
 * Drives Windows services through ServiceController. ManageService stops and/or starts one service
 * on a worker thread and reports success as a bool, logging through the given logger.
 * IsServiceRunning answers a single status query. Every failure, including a missing service or a
 * timed-out wait, becomes false.
 */
using MibeNix.LogManager;
using System;
using System.ServiceProcess;
using System.Threading.Tasks;

namespace MibeNix.CommonLib
{
    public static class ServiceUtil
    {
        /// <summary>
        /// Restart runs both halves of ManageService: first the stop, then the start.
        /// </summary>
        public enum ServiceAction
        {
            Start,
            Stop,
            Restart,
        }

        /// <summary>
        /// Starts, stops or restarts a service and waits up to 30 seconds for each state. Returns
        /// false, with the reason logged, when the service is missing or does not get there.
        /// </summary>
        public static async Task<bool> ManageService(string serviceName, ServiceAction action, ILogger logger)
        {
            // Task.Run keeps the blocking waits, up to 30 s each, off the caller's thread.
            return await Task.Run(() =>
            {
                try
                {
                    using (var sc = new ServiceController(serviceName))
                    {
                        var timeout = TimeSpan.FromSeconds(30);
                        // Start skips this branch, and so does a service that is already stopped.
                        if (action != ServiceAction.Start && sc.Status != ServiceControllerStatus.Stopped)
                        {
                            sc.Stop();
                            sc.WaitForStatus(ServiceControllerStatus.Stopped, timeout);
                        }
                        if (action != ServiceAction.Stop)
                        {
                            // Status is cached after its first read, so Refresh makes this check
                            // current.
                            sc.Refresh();
                            if (sc.Status != ServiceControllerStatus.Running)
                            {
                                sc.Start();
                                sc.WaitForStatus(ServiceControllerStatus.Running, timeout);
                            }
                        }
                    }
                    // logger may be null; the ?. then skips logging.
                    logger?.Log("INFO", $"Service {serviceName}: {action} done");
                    return true;
                }
                catch (Exception ex)
                {
                    // A missing service or a WaitForStatus timeout ends here as false.
                    logger?.Log("ERROR", $"Service {serviceName}: {action} failed - {ex.Message}");
                    return false;
                }
            });
        }

        /// <summary>
        /// True only for Running, so StartPending and a missing service both give false.
        /// </summary>
        public static bool IsServiceRunning(string serviceName)
        {
            try
            {
                using (var sc = new ServiceController(serviceName))
                    return sc.Status == ServiceControllerStatus.Running;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
