using System;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Management;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using MibeNix.DataLib;
using MibeNix.IPC;
using MibeNix.LogManager;
using Newtonsoft.Json;

namespace MibeNix.Service
{
    /// <summary>
    /// The protection service "PririRex.Service": loads the library handles, points the adapters'
    /// DNS at this machine, runs pririrex.dns.exe beside it, watches the adapters' name servers and
    /// answers the pipe "ValneLinPririRexService". Stopping it undoes all of that.
    /// </summary>
    public class PririRexService : ServiceBase
    {
        public const string PipeName = "ValneLinPririRexService";
        private CancellationTokenSource _pipeCts;

        public PririRexService()
        {
            ServiceName = PririRexData.ServiceName;
        }

        private static void Main()
        {
            Run(new PririRexService());
        }

        protected override void OnStart(string[] args)
        {
            Handles.CreateHandles();
            PendingOpsCleaner.RemovePririrexEntries();
            SaveAdapterDns();
            Dns.SetDNStoLocal();
            Dns.StartDNS(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pririrex.dns.exe"));
            Dns.isDNSServerRunning = true;
            DnsWatcher.StartDnsEntriesWatcher();
            FunctionInvoker.RegisterType(typeof(PririRexService));
            _pipeCts = new CancellationTokenSource();
            Task.Run(() => ServePipeAsync(_pipeCts.Token));
        }

        protected override void OnStop()
        {
            _pipeCts?.Cancel();
            Dns.StopDNSServer();
        }

        /// <summary>
        /// Keeps the first IP-enabled adapter's own name servers (this machine's left out) as the
        /// primary and secondary DNS that stopping the service gives back.
        /// </summary>
        internal static void SaveAdapterDns()
        {
            using (var searcher = new ManagementObjectSearcher(@"root\cimv2", "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled=True"))
            {
                foreach (ManagementObject nic in searcher.Get())
                {
                    var servers = ((nic["DNSServerSearchOrder"] as string[]) ?? new string[0]).Where(s => s != "127.0.0.1" && s != "::1").ToArray();
                    if (servers.Length == 0) continue;
                    Dns.primaryDns = servers[0];
                    Dns.secondaryDns = servers.Length > 1 ? servers[1] : null;
                    LogFunctions.Log("INFO", $"Saved adapter DNS: {Dns.primaryDns} {Dns.secondaryDns}");
                    return;
                }
            }
        }

        [PipeCallable]
        public static string HealthCheck()
        {
            var dns = Dns._dnsProc;
            return dns != null && !dns.HasExited ? "OK" : "DNS server not running";
        }

        /// <summary>
        /// Called by the installer before it replaces the files: stops the DNS server and gives
        /// the adapters their own name servers back.
        /// </summary>
        [PipeCallable]
        public static string RemoveProtection()
        {
            Dns.StopDNSServer();
            return "OK";
        }

        internal static PipeResponse Answer(PipeRequest request)
        {
            if (request.Type == "ping")
                return new PipeResponse { RequestId = request.RequestId, Status = "ok", Result = "pong" };
            var (status, result) = FunctionInvoker.Invoke(request.Name ?? "", request.Args);
            return new PipeResponse { RequestId = request.RequestId, Status = status, Result = status == "ok" ? result : null, Error = status == "ok" ? null : result };
        }

        /// <summary>
        /// One JSON request and one JSON response per connection, each a pipe message, as the
        /// updater's and installer's clients expect.
        /// </summary>
        private static async Task ServePipeAsync(CancellationToken ct)
        {
            while (!ct.IsCancellationRequested)
            {
                try
                {
                    using (var pipe = new NamedPipeServerStream(PipeName, PipeDirection.InOut, 1, PipeTransmissionMode.Message, PipeOptions.Asynchronous))
                    {
                        await pipe.WaitForConnectionAsync(ct).ConfigureAwait(false);
                        var buffer = new byte[4096];
                        var message = new StringBuilder();
                        do
                        {
                            int read = await pipe.ReadAsync(buffer, 0, buffer.Length, ct).ConfigureAwait(false);
                            if (read == 0) break;
                            message.Append(Encoding.UTF8.GetString(buffer, 0, read));
                        } while (!pipe.IsMessageComplete);

                        var response = Answer(JsonConvert.DeserializeObject<PipeRequest>(message.ToString()));
                        var bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(response));
                        await pipe.WriteAsync(bytes, 0, bytes.Length, ct).ConfigureAwait(false);
                        await pipe.FlushAsync(ct).ConfigureAwait(false);
                    }
                }
                catch (OperationCanceledException)
                {
                    return;
                }
                catch (Exception ex)
                {
                    LogFunctions.Log("ERROR", $"Pipe server {PipeName} stopped: {ex.Message}");
                    return;
                }
            }
        }
    }
}
