using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace MibeNix.Update.IPC
{
    public sealed class PipeRequest
    {
        public string Type { get; set; }           // "runFunction", "ping", etc.
        public string Name { get; set; }           // function name (when type=runFunction)
        public string[] Args { get; set; }         // arguments (optional)
        public string RequestId { get; set; } = Guid.NewGuid().ToString("N");
    }

    public sealed class PipeResponse
    {
        public string RequestId { get; set; }      // echo of the request id
        public string Status { get; set; }         // "ok" or "error"
        public string Result { get; set; }         // e.g. "OK", "pong"
        public string Error { get; set; }          // message if error
    }

    public sealed class PipeClient
    {
        private readonly string _serverName;
        private readonly string _pipeName;

        /// <param name="pipeName">The pipe name (e.g., "ValneLinPririRexService" or "ValneLinPririRexService-S-1-5-18").</param>
        /// <param name="serverName">Use "." to connect on localhost.</param>
        public PipeClient(string pipeName, string serverName = ".")
        {
            // A null pipe name throws here rather than on first connect; a blank server name falls
            // back to the local machine.
            _pipeName = pipeName ?? throw new ArgumentNullException(nameof(pipeName));
            _serverName = string.IsNullOrWhiteSpace(serverName) ? "." : serverName;
        }

        /// <summary>
        /// Waits until the service is taking connections (or times out).
        /// </summary>
        public bool WaitForServer(int overallTimeoutMs, int pollIntervalMs = 200)
        {
            var sw = Stopwatch.StartNew();
            // Each probe waits up to 200 ms plus the poll interval, so the loop can run slightly
            // past the overall timeout.
            while (sw.ElapsedMilliseconds < overallTimeoutMs)
            {
                try
                {
                    using (var probe = new NamedPipeClientStream(_serverName, _pipeName, PipeDirection.Out))
                    {
                        probe.Connect(200);
                        return true;
                    }
                }
                catch (TimeoutException)
                {
                    // server not listening yet
                }
                catch (IOException)
                {
                    // server restarting or briefly unavailable
                }
                catch (UnauthorizedAccessException)
                {
                    // Treat as "server present" – client will enforce the right to connect.
                    return true;
                }

                Thread.Sleep(pollIntervalMs);
            }
            return false;
        }

        /// <summary>
        /// Sends a function invocation and returns the JSON response.
        /// </summary>
        public PipeResponse SendFunction(string functionName, string[] args, int connectTimeoutMs, int operationTimeoutMs)
        {
            return SendFunctionAsync(functionName, args, connectTimeoutMs, operationTimeoutMs, default).GetAwaiter().GetResult();
        }

        public async Task<PipeResponse> SendFunctionAsync(string functionName, string[] args, int connectTimeoutMs, int operationTimeoutMs, CancellationToken cancellationToken = default)
        {
            var req = new PipeRequest
            {
                Type = "runFunction",
                Name = functionName,
                Args = args ?? Array.Empty<string>()
            };

            var reqJson = JsonHelper.Serialize(req);
            var respJson = await SendRawAsync(reqJson, connectTimeoutMs, operationTimeoutMs, cancellationToken).ConfigureAwait(false);

            // An empty reply, such as a server disconnecting before writing, gives null instead of
            // a parse error.
            if (string.IsNullOrEmpty(respJson)) return null;
            return JsonHelper.Deserialize<PipeResponse>(respJson);
        }

        public async Task<bool> PingAsync(int connectTimeoutMs, int operationTimeoutMs, CancellationToken cancellationToken = default)
        {
            var req = new PipeRequest { Type = "ping" };
            var respJson = await SendRawAsync(JsonHelper.Serialize(req), connectTimeoutMs, operationTimeoutMs, cancellationToken).ConfigureAwait(false);
            if (string.IsNullOrEmpty(respJson)) return false;

            var pr = JsonHelper.Deserialize<PipeResponse>(respJson);
            // Requires both Status "ok" and Result "pong"; Status is compared case-sensitively,
            // Result is not.
            return pr.Status == "ok" && string.Equals(pr.Result, "pong", StringComparison.OrdinalIgnoreCase);
        }

        // --------- low-level raw send/receive -------------
        private async Task<string> SendRawAsync(string requestJson, int connectTimeoutMs, int operationTimeoutMs, CancellationToken externalCt)
        {
            using (var cts = CancellationTokenSource.CreateLinkedTokenSource(externalCt))
            {
                // The operation timeout covers connect, write and read together, and an outside
                // cancellation also stops it.
                cts.CancelAfter(operationTimeoutMs);

                using (var client = new NamedPipeClientStream(_serverName, _pipeName, PipeDirection.InOut, PipeOptions.Asynchronous))
                {
                    // The token only stops waiting for Task.Run to begin; once running, Connect
                    // ends only by success or its own timeout.
                    await Task.Run(() => client.Connect(connectTimeoutMs), cts.Token).ConfigureAwait(false);

                    // IPC is message framed by the pipe (see server)
                    if (client.ReadMode != PipeTransmissionMode.Message)
                        client.ReadMode = PipeTransmissionMode.Message;

                    // Write request
                    var reqBytes = Encoding.UTF8.GetBytes(requestJson ?? "");
                    await client.WriteAsync(reqBytes, 0, reqBytes.Length, cts.Token).ConfigureAwait(false);
                    await client.FlushAsync(cts.Token).ConfigureAwait(false);

                    // Read single message response
                    var buffer = new byte[4096];
                    var chars = new char[Encoding.UTF8.GetMaxCharCount(buffer.Length)];
                    var decoder = Encoding.UTF8.GetDecoder();
                    var sb = new StringBuilder();
                    do
                    {
                        // Reads repeat until the pipe reports the message complete, so a reply
                        // larger than 4096 bytes is joined from chunks.
                        int read = await client.ReadAsync(buffer, 0, buffer.Length, cts.Token).ConfigureAwait(false);
                        if (read == 0) break; // disconnect
                        // The decoder keeps the bytes of a multibyte UTF-8 character that crosses
                        // a 4096-byte boundary for the next chunk.
                        var chunk = new string(chars, 0, decoder.GetChars(buffer, 0, read, chars, 0));
                        sb.Append(chunk);
                    } while (!client.IsMessageComplete);

                    return sb.ToString();
                }
            }
        }
    }
}
