// STAND-IN for the Windows service control manager, whose ServiceController Mono does not
// implement on Linux. A service is found where Windows registers it,
// HKLM\SYSTEM\CurrentControlSet\Services\<name> (ImagePath); Start runs that program under
// Debian's mono-service (the real host for ServiceBase), Stop sends it SIGTERM so that OnStop
// runs, and the status comes from whether the process in mono-service's lock file is alive.
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Win32;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus
    {
        Stopped = 1, StartPending = 2, StopPending = 3, Running = 4, ContinuePending = 5, PausePending = 6, Paused = 7,
    }

    public class TimeoutException : SystemException
    {
        public TimeoutException(string message) : base(message) { }
    }

    public class ServiceController : IDisposable
    {
        ServiceControllerStatus? status;
        bool stopRequested;

        public ServiceController(string name) { ServiceName = name; }

        public string ServiceName { get; }

        string LockFile => Path.Combine("/tmp", "service-" + Regex.Replace(ServiceName, @"[^\w.-]", "_") + ".lock");

        string ImagePath
        {
            get
            {
                using (var key = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\" + ServiceName))
                    return key?.GetValue("ImagePath") as string
                        ?? throw new InvalidOperationException($"Service {ServiceName} was not found on computer '.'.");
            }
        }

        int Pid()
        {
            try
            {
                int pid = int.Parse(File.ReadAllText(LockFile).Trim());
                return Directory.Exists("/proc/" + pid) && !File.ReadAllText($"/proc/{pid}/stat").Contains(") Z ") ? pid : 0;
            }
            catch (Exception) { return 0; }
        }

        public ServiceControllerStatus Status
        {
            get
            {
                if (status == null)
                {
                    _ = ImagePath;
                    bool alive = Pid() != 0;
                    status = alive ? (stopRequested ? ServiceControllerStatus.StopPending : ServiceControllerStatus.Running) : ServiceControllerStatus.Stopped;
                    if (!alive) stopRequested = false;
                }
                return status.Value;
            }
        }

        public void Refresh() => status = null;

        public void Start()
        {
            Refresh();
            if (Status != ServiceControllerStatus.Stopped)
                throw new InvalidOperationException($"Cannot start service {ServiceName} on computer '.'.");
            string image = ImagePath.Trim();
            string program = image.StartsWith("\"") ? image.Substring(1, image.IndexOf('"', 1) - 1) : image.Split(' ')[0];
            File.Delete(LockFile);
            var start = new ProcessStartInfo("mono-service",
                $"-l:\"{LockFile}\" -d:\"{Path.GetDirectoryName(program)}\" \"{program}\"") { UseShellExecute = false };
            Process.Start(start).WaitForExit();
            status = ServiceControllerStatus.StartPending;
        }

        /// <summary>
        /// Only the service's own process is signalled; the real ServiceController first stops any
        /// running dependent services and asks the service control manager, not the process.
        /// </summary>
        public void Stop()
        {
            Refresh();
            int pid = Pid();
            _ = ImagePath;
            if (pid == 0) throw new InvalidOperationException($"Cannot stop {ServiceName} service on computer '.'.");
            Process.Start(new ProcessStartInfo("kill", "-TERM " + pid) { UseShellExecute = false }).WaitForExit();
            stopRequested = true;
            status = ServiceControllerStatus.StopPending;
        }

        public void WaitForStatus(ServiceControllerStatus desired) => WaitForStatus(desired, TimeSpan.MaxValue);

        public void WaitForStatus(ServiceControllerStatus desired, TimeSpan timeout)
        {
            var until = timeout == TimeSpan.MaxValue ? DateTime.MaxValue : DateTime.UtcNow + timeout;
            while (true)
            {
                Refresh();
                if (Status == desired) return;
                if (DateTime.UtcNow > until) throw new TimeoutException("Time out has expired and the operation has not been completed.");
                Threading.Thread.Sleep(250);
            }
        }

        /// <summary>
        /// Close and Dispose do nothing here, while the real ones release the handle to the
        /// service.
        /// </summary>
        public void Close() { }
        public void Dispose() { }
    }
}
