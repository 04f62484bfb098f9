using ValneLin.PririRex.Updater.UpdaterHandle;
using System;
using System.ServiceProcess;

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
                // Waits until the service has stopped, however long that takes, so the start
                // below happens.
                sc.WaitForStatus(ServiceControllerStatus.Stopped);
                sc.Refresh();
            }

            if (sc.Status.Equals(ServiceControllerStatus.Stopped))
            {
                sc.Start();
            }
        }
    }
}
