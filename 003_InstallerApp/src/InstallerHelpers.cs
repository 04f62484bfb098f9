using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using MibeNix.DataLib;
using MibeNix.IPC;
using Newtonsoft.Json;

namespace MibeNix.Installer
{
    /// <summary>
    /// Registers the protection service (PririRex.Service.exe in the install folder) with the
    /// service control manager through sc, and starts it.
    /// </summary>
    public class InstallerClient
    {
        public string MainServiceName => PririRexData.ServiceName;

        public void SetupServices(string folder)
        {
            string settings = $"binPath= \"\\\"{Path.Combine(folder, "PririRex.Service.exe")}\\\"\" start= auto";
            // 1073: the service exists already (an upgrade), so its settings are updated instead.
            int code = RunSc($"create \"{MainServiceName}\" {settings} DisplayName= \"{MainServiceName}\"", false, out string output, out string error);
            if (code == 1073)
                RunSc($"config \"{MainServiceName}\" {settings}", true, out _, out _);
            else if (code != 0)
                throw new InvalidOperationException($"sc create failed ({code}): {output}{error}");
            RunSc($"start \"{MainServiceName}\"", false, out _, out _);
        }

        /// <summary>
        /// Runs sc.exe with the arguments and returns its exit code; with throwOnError a code other
        /// than 0 throws, with what sc printed.
        /// </summary>
        public static int RunSc(string arguments, bool throwOnError, out string output, out string error)
        {
            using (var sc = Process.Start(new ProcessStartInfo("sc.exe", arguments)
            {
                UseShellExecute = false, CreateNoWindow = true, RedirectStandardOutput = true, RedirectStandardError = true
            }))
            {
                var stderr = sc.StandardError.ReadToEndAsync();
                output = sc.StandardOutput.ReadToEnd();
                error = stderr.Result;
                sc.WaitForExit();
                if (throwOnError && sc.ExitCode != 0)
                    throw new InvalidOperationException($"sc {arguments} failed ({sc.ExitCode}): {output}{error}");
                return sc.ExitCode;
            }
        }
    }

    public static class ServiceManager
    {
        /// <summary>
        /// Asks the service to stop when it is not stopped and waits for that up to the timeout;
        /// a service that does not exist counts as stopped, and a timeout is left to the caller,
        /// which checks the state again.
        /// </summary>
        public static void EnsureStopped(string serviceName, TimeSpan timeout)
        {
            try
            {
                using (var sc = new ServiceController(serviceName))
                {
                    if (sc.Status == ServiceControllerStatus.Stopped) return;
                    if (sc.Status != ServiceControllerStatus.StopPending) sc.Stop();
                    sc.WaitForStatus(ServiceControllerStatus.Stopped, timeout);
                }
            }
            catch (InvalidOperationException) { }
            catch (System.ServiceProcess.TimeoutException) { }
        }
    }

    public static class SimpleTaskCreator
    {
        /// <summary>
        /// Creates (or replaces) a Task Scheduler task that runs the program with its arguments when
        /// it is run on demand, in the session of the user who is logged on.
        /// </summary>
        public static void CreateTask(string name, string exePath, string arguments)
        {
            using (var schtasks = Process.Start(new ProcessStartInfo("schtasks.exe",
                $"/create /f /tn \"{name}\" /tr \"\\\"{exePath}\\\" {arguments}\" /sc once /st 00:00 /it")
            { UseShellExecute = false, CreateNoWindow = true }))
            {
                schtasks.WaitForExit();
                if (schtasks.ExitCode != 0) throw new InvalidOperationException($"schtasks could not create the task {name} ({schtasks.ExitCode})");
            }
        }
    }

    /// <summary>
    /// The service pipe's client: one JSON PipeRequest and one JSON PipeResponse, each a pipe
    /// message, as the service's pipe server speaks.
    /// </summary>
    public sealed class NewPipeClient
    {
        private readonly string pipeName;

        public NewPipeClient(string pipeName) { this.pipeName = pipeName; }

        /// <summary>The timeout covers connecting, sending and the reply together.</summary>
        public async Task<PipeResponse> SendFunctionAsync(string functionName, string[] args, int timeoutMs)
        {
            using (var cts = new CancellationTokenSource(timeoutMs))
            using (var client = new NamedPipeClientStream(".", pipeName, PipeDirection.InOut, PipeOptions.Asynchronous))
            {
                await client.ConnectAsync(timeoutMs, cts.Token);
                client.ReadMode = PipeTransmissionMode.Message;
                byte[] request = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(new PipeRequest { Type = "runFunction", Name = functionName, Args = args ?? new string[0] }));
                await client.WriteAsync(request, 0, request.Length, cts.Token);
                await client.FlushAsync(cts.Token);

                var reply = new MemoryStream();
                var buffer = new byte[4096];
                do
                {
                    int read = await client.ReadAsync(buffer, 0, buffer.Length, cts.Token);
                    if (read == 0) break;
                    reply.Write(buffer, 0, read);
                } while (!client.IsMessageComplete);
                return JsonConvert.DeserializeObject<PipeResponse>(Encoding.UTF8.GetString(reply.ToArray()));
            }
        }
    }
}
