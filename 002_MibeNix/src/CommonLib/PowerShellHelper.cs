/*
 * Runs powershell.exe either on a script file or on an inline command string, and collects its
 * standard output and standard error into a PowerShellResult. Both async methods follow the same
 * sequence. They start the process with asynchronous line readers and poll for its exit under a
 * token linked to the caller's token and to a timeout. If that token is cancelled they kill the
 * process and rethrow, so cancellation reaches the caller as an exception. Any other exception is
 * turned into a result with ExitCode -1. The synchronous wrapper blocks on the script method with
 * a 15-second timeout and prints the output and error text to the console.
 */
using System;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;


namespace MibeNix.CommonLib
{


    public static class PowerShellHelper
    {
        /// <summary>
        /// Runs a PowerShell script and returns the output
        /// </summary>
        /// <param name="scriptPath">Path to the PowerShell script file</param>
        /// <param name="cancellationToken">Cancellation token for timeout support</param>
        /// <param name="timeoutSeconds">Timeout in seconds (default 30)</param>
        /// <returns>PowerShell execution result</returns>
        public static async Task<PowerShellResult> RunPowerShellScriptAsync(string scriptPath, CancellationToken cancellationToken = default, int timeoutSeconds = 30)
        {
            // OperationCanceledException is logged and rethrown by the outer catch, while every
            // other exception becomes a failed result, so callers must handle both outcomes.
            try
            {
                LogManager.LogFunctions.Log("DEBUG", $"Starting PowerShell script: {scriptPath}");

                // Configure the PowerShell process to run the script
                var startInfo = new ProcessStartInfo
                {
                    FileName = "powershell.exe",
                    Arguments = $"-ExecutionPolicy Bypass -File \"{scriptPath}\"",
                    RedirectStandardOutput = true,
                    RedirectStandardError = true,
                    UseShellExecute = false,
                    CreateNoWindow = true
                };

                using (var process = new Process { StartInfo = startInfo })
                {
                    // Capture the output and errors
                    var outputBuilder = new System.Text.StringBuilder();
                    var errorBuilder = new System.Text.StringBuilder();

                    // These handlers run on other threads as lines arrive. A null Data value marks
                    // the end of the stream and is skipped, and AppendLine adds a newline after
                    // each line, so non-empty output ends with one.
                    process.OutputDataReceived += (sender, e) => {
                        if (e.Data != null) outputBuilder.AppendLine(e.Data);
                    };
                    process.ErrorDataReceived += (sender, e) => {
                        if (e.Data != null) errorBuilder.AppendLine(e.Data);
                    };

                    // Start the process
                    process.Start();
                    // Both streams are read asynchronously so that neither redirected pipe buffer
                    // can fill up and stall the child process; these calls are valid only after
                    // Start.
                    process.BeginOutputReadLine();
                    process.BeginErrorReadLine();

                    // Create timeout cancellation token
                    using (var timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken))
                    {
                        // The linked source fires on whichever comes first, the caller's token or
                        // the timeout; with the default of 30 it cancels 30 seconds after this
                        // line.
                        timeoutCts.CancelAfter(TimeSpan.FromSeconds(timeoutSeconds));

                        try
                        {
                            // Use Task.Run for better control over cancellation
                            await Task.Run(() =>
                            {
                                // Each WaitForExit(100) blocks a pool thread for up to 100 ms, so
                                // a cancellation is noticed within about 100 ms. Passing the token
                                // to Task.Run also stops the loop from starting if cancellation
                                // has already happened.
                                while (!process.WaitForExit(100)) // Check every 100ms instead of blocking
                                {
                                    timeoutCts.Token.ThrowIfCancellationRequested();
                                }
                            }, timeoutCts.Token).ConfigureAwait(false);
                        }
                        catch (OperationCanceledException)
                        {
                            // Kill the process if it's still running
                            LogManager.LogFunctions.Log("WARNING", "PowerShell script timed out or was cancelled, killing process");
                            try
                            {
                                // The HasExited check skips the kill when the process has just
                                // finished. Kill can still throw if the process exits between the
                                // check and the call, which the catch below absorbs.
                                if (!process.HasExited)
                                {
                                    process.Kill();
                                    process.WaitForExit(5000); // Give it 5 seconds to die
                                }
                            }
                            catch (Exception killEx)
                            {
                                LogManager.LogFunctions.Log("ERROR", $"Error killing PowerShell process: {killEx.Message}");
                            }
                            // The rethrow lands in the outer OperationCanceledException handler,
                            // which logs a second warning and rethrows again to the caller.
                            throw;
                        }
                    }

                    // WaitForExit(int) returning true does not guarantee that the redirected
                    // streams have drained; the wait without a timeout returns once they have.
                    process.WaitForExit();
                    // After the unbounded WaitForExit above, the builders hold the complete output
                    // and no handler is still appending.
                    string output = outputBuilder.ToString();
                    string error = errorBuilder.ToString();
                    int exitCode = process.ExitCode;

                    LogManager.LogFunctions.Log("DEBUG", $"PowerShell script completed with exit code: {exitCode}");
                    if (!string.IsNullOrEmpty(output))
                    {
                        LogManager.LogFunctions.Log("INFO", $"PowerShell Output: {output.Trim()}");
                    }
                    if (!string.IsNullOrEmpty(error))
                    {
                        LogManager.LogFunctions.Log("ERROR", $"PowerShell Error: {error.Trim()}");
                    }

                    // Success requires both exit code 0 and empty standard error. For example, a
                    // script that exits with 0 but writes one line to stderr reports Success
                    // false, unlike RunPowerShellCommandAsync, which checks the exit code only.
                    return new PowerShellResult
                    {
                        Output = output,
                        Error = error,
                        ExitCode = exitCode,
                        Success = exitCode == 0 && string.IsNullOrEmpty(error)
                    };
                }
            }
            catch (OperationCanceledException)
            {
                LogManager.LogFunctions.Log("WARNING", "PowerShell script execution was cancelled");
                throw;
            }
            catch (Exception ex)
            {
                LogManager.LogFunctions.Log("ERROR", $"An error occurred while running the PowerShell script: {ex.Message}");
                LogManager.LogFunctions.Log("DEBUG", $"Stack Trace: {ex.StackTrace}");
                // This path also covers failures before the script runs, such as powershell.exe
                // failing to start. Error then holds the exception message.
                return new PowerShellResult
                {
                    Output = "",
                    Error = ex.Message,
                    ExitCode = -1,
                    Success = false
                };
            }
        }

        /// <summary>
        /// Runs a PowerShell script and displays the output (synchronous wrapper for async method)
        /// </summary>
        /// <param name="scriptPath">Path to the PowerShell script file</param>
        public static void RunPowerShellScript(string scriptPath)
        {
            try
            {
                LogManager.LogFunctions.Log("WARNING", "Using synchronous PowerShell execution - consider upgrading to async version");
                // This wrapper uses a 15-second timeout instead of the async default of 30, and it
                // passes no token the caller could cancel.
                var task = RunPowerShellScriptAsync(scriptPath, CancellationToken.None, 15);
                // Wait wraps any exception from the task in an AggregateException, including the
                // OperationCanceledException raised on timeout, and the catch below unwraps it.
                task.Wait(); // Block on async method
                
                var resultObj = task.Result;
                if (!string.IsNullOrEmpty(resultObj.Output))
                {
                    Console.WriteLine(resultObj.Output);
                }
                if (!string.IsNullOrEmpty(resultObj.Error))
                {
                    Console.WriteLine(resultObj.Error);
                }
            }
            catch (AggregateException ex)
            {
                var innerEx = ex.GetBaseException();
                LogManager.LogFunctions.Log("ERROR", $"Synchronous PowerShell execution failed: {innerEx.Message}");
                // Callers of the synchronous wrapper receive the innermost exception, for example
                // the cancellation on timeout, rather than the AggregateException.
                throw innerEx;
            }
        }

        /// <summary>
        /// Runs a PowerShell command directly (not from a file)
        /// </summary>
        /// <param name="command">PowerShell command to execute</param>
        /// <param name="cancellationToken">Cancellation token for timeout support</param>
        /// <param name="timeoutSeconds">Timeout in seconds (default 30)</param>
        /// <returns>PowerShell execution result</returns>
        public static async Task<PowerShellResult> RunPowerShellCommandAsync(string command, CancellationToken cancellationToken = default, int timeoutSeconds = 30)
        {
            try
            {
                LogManager.LogFunctions.Log("DEBUG", $"Running PowerShell command: {command}");

                // The command Write-Output "hi" becomes the argument string -Command "Write-Output
                // \"hi\"".
                var startInfo = new ProcessStartInfo
                {
                    FileName = "powershell.exe",
                    // Quotes inside the command are escaped so that it stays one argument.
                    Arguments = $"-ExecutionPolicy Bypass -Command \"{command.Replace("\"", "\\\"")}\"",
                    RedirectStandardOutput = true,
                    RedirectStandardError = true,
                    UseShellExecute = false,
                    CreateNoWindow = true
                };

                using (var process = new Process { StartInfo = startInfo })
                {
                    var outputBuilder = new System.Text.StringBuilder();
                    var errorBuilder = new System.Text.StringBuilder();

                    process.OutputDataReceived += (sender, e) => {
                        if (e.Data != null) outputBuilder.AppendLine(e.Data);
                    };
                    process.ErrorDataReceived += (sender, e) => {
                        if (e.Data != null) errorBuilder.AppendLine(e.Data);
                    };

                    process.Start();
                    process.BeginOutputReadLine();
                    process.BeginErrorReadLine();

                    using (var timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken))
                    {
                        timeoutCts.CancelAfter(TimeSpan.FromSeconds(timeoutSeconds));

                        try
                        {
                            await Task.Run(() =>
                            {
                                while (!process.WaitForExit(100)) // Check every 100ms instead of blocking
                                {
                                    timeoutCts.Token.ThrowIfCancellationRequested();
                                }
                            }, timeoutCts.Token).ConfigureAwait(false);
                        }
                        catch (OperationCanceledException)
                        {
                            // Unlike the script variant, errors from killing the process are
                            // swallowed here without being logged.
                            try
                            {
                                if (!process.HasExited)
                                {
                                    process.Kill();
                                    process.WaitForExit(5000);
                                }
                            }
                            catch { }
                            throw;
                        }
                    }

                    // Lets the redirected streams drain, as in RunPowerShellScriptAsync.
                    process.WaitForExit();
                    // Success depends only on the exit code, so standard error text does not mark
                    // the command as failed, and unlike the script variant nothing is logged here.
                    return new PowerShellResult
                    {
                        Output = outputBuilder.ToString(),
                        Error = errorBuilder.ToString(),
                        ExitCode = process.ExitCode,
                        Success = process.ExitCode == 0
                    };
                }
            }
            catch (OperationCanceledException)
            {
                LogManager.LogFunctions.Log("WARNING", "PowerShell command execution was cancelled");
                throw;
            }
            catch (Exception ex)
            {
                LogManager.LogFunctions.Log("ERROR", $"Error running PowerShell command: {ex.Message}");
                // A command that fails to start, or any other non-cancellation exception, produces
                // ExitCode -1 with the exception message in Error.
                return new PowerShellResult
                {
                    Output = "",
                    Error = ex.Message,
                    ExitCode = -1,
                    Success = false
                };
            }
        }
    }

    /// <summary>
    /// Result object for PowerShell execution
    /// </summary>
    public class PowerShellResult
    {
        /// <summary>
        /// Output and Error start as empty strings, so a result built without setting them reads ""
        /// rather than null.
        /// </summary>
        public string Output { get; set; } = "";
        public string Error { get; set; } = "";
        public int ExitCode { get; set; }
        public bool Success { get; set; }
        
        /// <summary>
        /// The null-conditional Trim calls tolerate Output or Error having been set to null through
        /// their public setters.
        /// </summary>
        public override string ToString()
        {
            return $"ExitCode: {ExitCode}, Success: {Success}, Output: {Output?.Trim()}, Error: {Error?.Trim()}";
        }
    }
}
