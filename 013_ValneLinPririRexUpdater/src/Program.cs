using ValneLin.PririRex.Updater.UpdaterHandle;
using System;
using System.ServiceProcess;
using System.Threading;

namespace ValneLin.PririRex.Updater
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main(string[] args)
        {
            var sc = new ServiceController("PririRex Update Service");

            if (sc.Status.Equals(ServiceControllerStatus.Running))
            {
                sc.Stop();
                // Status is cached, so it must be refreshed before the next check.
                sc.Refresh();
            }

            if (sc.Status.Equals(ServiceControllerStatus.StopPending))
            {
                // Waits only once; if the service is still stopping after five seconds, the check
                // below fails and no start happens.
                Thread.Sleep(5000);
                sc.Refresh();
            }

            if (sc.Status.Equals(ServiceControllerStatus.Stopped))
            {
                sc.Start();
            }
        }
    }
}
