/*
 * Sends one line of text over a local named pipe and returns the server's one-line reply, retrying
 * the connection when it times out. SendFunctionToPipe packs a function name and its parameters
 * into a "runfunction=" message, and PerformServiceAction turns a service action into a
 * "<verb>_service=<name>" message; both pass through SendMessageToPipe. In SendMessageToPipe, a
 * failed connection yields "pipe_closed" and any other exception yields an empty string, so
 * callers compare strings rather than catch exceptions. PerformServiceAction uses the pipe only
 * when the current user is not an administrator; otherwise it calls ServiceUtil.ManageService in
 * process.
 */
using System;
using System.IO.Pipes;
using System.IO;
using System.Threading.Tasks;
using MibeNix.LogManager;
using System.ServiceProcess;

namespace MibeNix.CommonLib
{
    public static class PipeClient
    {
        /// <summary>
        /// With functionName "Scan" and parameters ["a","b"] the message is
        /// "runfunction=Scan:a::b", and with null or empty parameters it is just
        /// "runfunction=Scan". The 200 ms timeout applies to each of up to five connect attempts.
        /// </summary>
        public static async Task<string> SendFunctionToPipe(string functionName, string[] parameters = null, string pipeName = "PririRexServicePipe")
        {
            string message = $"runfunction={functionName}";
            if (parameters != null && parameters.Length > 0)
                message += $":{string.Join("::", parameters)}";
            
            return await SendMessageToPipe(message, pipeName, 200);
        }
        /// <summary>
        /// The timeout is in milliseconds and applies to each attempt, so with the default of 5000
        /// the worst case is about five times 5.1 seconds before "pipe_closed" is returned.
        /// ReadLineAsync can return null if the server closes the pipe without replying.
        /// </summary>
        public static async Task<string> SendMessageToPipe(string message,string pipename = "PririRexPipe",int timeout = 5000)
        {
            try
            {
                using (var pipeClient = new NamedPipeClientStream(".", pipename, PipeDirection.InOut))
                {
                    bool isConnected = false;
                    int retryCount = 0;
                    const int maxRetries = 5;

                    // Only TimeoutException is retried; any other connect error escapes to the
                    // outer catch and the method returns "".
                    while (!isConnected && retryCount < maxRetries)
                    {
                        try
                        {
                            await pipeClient.ConnectAsync(timeout);
                            isConnected = true;
                          
                        }
                        catch (System.TimeoutException)
                        {
                            retryCount++;
                            await Task.Delay(100); // Wait before retrying
                        }
                    }

                    if (!isConnected)
                    {
                        LogFunctions.Log("DEBUG", "Failed to connect to pipe server after multiple attempts.");
                        return "pipe_closed";
                    }

                    // AutoFlush pushes the line out as soon as it is written, so the server
                    // receives the request before this side starts waiting on the reply. The
                    // reader and writer are not disposed on their own; the pipe is disposed by the
                    // using block.
                    StreamWriter streamWriter = new StreamWriter(pipeClient) { AutoFlush = true };
                    StreamReader streamReader = new StreamReader(pipeClient);

                    // Write to pipe
                    await streamWriter.WriteLineAsync(message);

                    // Read the response
                    return await streamReader.ReadLineAsync();

                }
            }
            catch (Exception e)
            {
                LogFunctions.Log("ERROR", "Error Sending Pipe Message: " + e.Message);
                return "";

            }
        }

    

        public static async Task<bool> PerformServiceAction(string ServiceName,ServiceUtil.ServiceAction action)
        {
            string takeAction = "";
      

            // An action value with no case here leaves takeAction empty, and the pipe message then
            // begins with "_service=".
            switch (action)
            {
                case ServiceUtil.ServiceAction.Start:
                    takeAction = "start";
                    break;
                case ServiceUtil.ServiceAction.Stop:
                    takeAction = "stop";
                    break;
                case ServiceUtil.ServiceAction.Restart:
                    takeAction = "restart";
                    break;
            }

            // Check if user is admin
            if (!ElevatedPrivileges.IsUserAdmin())
            {

                // Try to request admin via pipe
                LogFunctions.Log("DEBUG", "Sending Message " + takeAction + "_service=" + ServiceName + " to pipe IntelliGuardServicePipe");
                // Only the exact reply "<verb>_service_success" counts as success; "pipe_closed",
                // "", null or any other text makes the method return false.
                string piperesponse = await PipeClient.SendMessageToPipe(takeAction  + "_service=" + ServiceName, "IntelliGuardServicePipe");
                LogFunctions.Log("DEBUG", "Pipe Response: " + piperesponse);
                if (piperesponse == takeAction + "_service_success")
                {
                    LogFunctions.Log("INFO", "Service Reported Service " + takeAction + " Success");
                    return true;
                }
                LogFunctions.Log("ERROR", "Service Reported Service " + takeAction + " Failed, maybe an issue with the pipe.");
                return false;
               

            }

            // This line is reached only by an administrator, who manages the service directly
            // without going through the pipe.
            ILogger appLogger = new Logger();
            return await ServiceUtil.ManageService(ServiceName, action, appLogger);
        }





    }
}
