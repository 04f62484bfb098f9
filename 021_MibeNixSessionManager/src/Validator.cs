/*
 * Checks clock times, signed tokens and licence expiry for the session. IsTimestampValid and
 * IsTimestampValidAsync compare a given Unix time with "now", and take "now" from network time
 * only while the shared useNetworkTimestamp flag is on. CheckSystemClockAsync sets that flag by
 * measuring drift between the local and network clocks, and starts a background resync when the
 * drift is too large. So the timestamp checks follow whatever the latest clock check left in the
 * flag. VerifySecureToken validates a JWT and ties it to the device by matching its thumbprint
 * claim against User.UserDeviceLicenceInfo.DeviceID.
 */
using MibeNix.CipherLib;
using MibeNix.CommonLib;
using MibeNix.DataLib;
using MibeNix.LogManager;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Claims;
using System.Threading;
using System.Threading.Tasks;

namespace MibeNix.SessionManager
{
    /// <summary>
    /// Clock, token and licence checks that share state through PririRexData and
    /// User.UserDeviceLicenceInfo.
    /// </summary>
    public static class Validator
    {
        #region Extern Methods
        /// <summary>
        /// These imports take no arguments and return a pointer. The library is only loaded on the
        /// first call, so a missing memory.dll surfaces as DllNotFoundException at that call and
        /// not at startup.
        /// </summary>
        [DllImport("memory.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "CopyMem")]
        public static extern IntPtr CopyMem();

        [DllImport("memory.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "AllocMem")]
        public static extern IntPtr AllocMem();

        [DllImport("memory.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "WriteMem")]
        public static extern IntPtr WriteMem();

        [DllImport("memory.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint = "FreeMemory")]
        public static extern void FreeMemory(IntPtr ptr);
        #endregion

        #region Helper Methods

        /// <summary>
        /// Returns a fixed string. The catch logs the error and returns an empty string instead of
        /// throwing.
        /// </summary>
        public static string CopyMemoryData()
        {
            try
            {
                string dll = "memory.dll";
                string str = "YOUR_COPY_MEMORY_KEY_HERE";
                return str;

            }
            catch (Exception e)
            {
                LogManager.LogFunctions.Log("ERROR", $"Exception: {e.Message}\n{e.StackTrace}");
                return "";
            }
        }


        public static string AllocMemoryData()
        {
            try
            {
                string str = "YOUR_ALLOC_MEMORY_KEY_HERE";
                return str;

            }
            catch (Exception e)
            {
                LogManager.LogFunctions.Log("ERROR", $"Exception: {e.Message}\n{e.StackTrace}");
                return "";
            }
        }


        /// <summary>
        /// Returns an empty string on both the normal and the error path.
        /// </summary>
        public static string WriteMemoryData()
        {
            try
            {

                string str = "";
                return str;

            }
            catch (Exception e)
            {
                LogManager.LogFunctions.Log("ERROR", $"Exception: {e.Message}\n{e.StackTrace}");
                return "";
            }
        }
        #endregion

        /// <summary>
        /// Whole seconds since the Unix epoch in UTC, the same unit the timestamp checks below
        /// compare against.
        /// </summary>
        public static long GetUnixTimestamp()
        {
            return DateTimeOffset.UtcNow.ToUnixTimeSeconds();
        }

        /// <summary>
        /// The window is symmetric because of Math.Abs, so times in the future pass as well as
        /// times in the past. For example, with timestamp 1000 and time 30, a "now" of 1025 gives
        /// diff 25 and returns true, while 1031 gives 31 and returns false. A negative time always
        /// fails.
        /// </summary>
        public static bool IsTimestampValid(long timestamp, int time)
        {
            // Get local system timestamp
            long systemTimestamp = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
            
            long currentTimestamp = systemTimestamp;
            // When the flag is on but the network call returns null, the local clock value stays
            // in use.
            long? networkTime = MibeNix.CipherLib.Jwt.GetNetworkUnixTimestamp();
            // Check if we should use network timestamp
            if (PririRexData.useNetworkTimestamp)
            {
                if (networkTime.HasValue)
                {
                    currentTimestamp = networkTime.Value;
                }
            }
            
            // Check if the difference between the timestamps is within the allowed window
            long timeDifference = Math.Abs(currentTimestamp - timestamp);
            // The boundary is inclusive: a difference exactly equal to time passes.
            return timeDifference <= time;
        }

        /// <summary>
        /// Unlike the synchronous version, this asks for network time only when the flag is on. Any
        /// exception, including cancellation through cancellationToken, is logged and turns into
        /// false.
        /// </summary>
        public static async Task<bool> IsTimestampValidAsync(long timestamp, int time, CancellationToken cancellationToken = default)
        {
            try
            {
                long systemTimestamp = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                long currentTimestamp = systemTimestamp;

                if (PririRexData.useNetworkTimestamp)
                {
                    long? networkTime = await CipherLib.Jwt.GetNetworkUnixTimestampAsync(cancellationToken).ConfigureAwait(false);
                    if (networkTime.HasValue)
                    {
                        currentTimestamp = networkTime.Value;
                    }
                }

                long timeDifference = Math.Abs(currentTimestamp - timestamp);
                bool isValid = timeDifference <= time;
                
                LogFunctions.Log("DEBUG", $"Async timestamp validation: current={currentTimestamp}, provided={timestamp}, diff={timeDifference}s, tolerance={time}s, valid={isValid}");
                return isValid;
            }
            catch (Exception ex)
            {
                LogManager.LogFunctions.Log("ERROR", $"Error in async timestamp validation: {ex.Message}");
                return false;
            }
        }

        /// <summary>
        /// TryParse uses the current culture, so null, empty or unparseable input counts as
        /// expired. The check uses local DateTime.Now with a strict greater-than, so an expiry
        /// equal to now is still valid. A date-only value parses to midnight, so the licence lapses
        /// as that day begins.
        /// </summary>
        public static bool isLicenceValid(string ExpiryDate)
        {

            if (DateTime.TryParse(ExpiryDate, out DateTime expiryDate))
            {
                if (DateTime.Now > expiryDate)
                {
                    return false;
                }
                else
                    return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns either the userdata claim's value or one of the strings "no principal",
        /// "nouserdata", "invalid device" or "error", and callers must tell these apart by value.
        /// There is no await inside, so the work runs synchronously before the task is returned.
        /// </summary>
        public static async Task<string> VerifySecureToken(string payload)
        {
            try
            {
                var principal = Jwt.ValidateJwtToken(payload, Jwt.sct);
                // The token is validated with Jwt.sct. A null principal means validation failed
                // without an exception.
                if (principal == null) return "no principal";
                IEnumerable<Claim> claims = principal.Claims;

                // Find the claim with the matching type
                // get the userdata 
                var dataClaim = claims.FirstOrDefault(c => c.Type == @"http://schemas.microsoft.com/ws/2008/06/identity/claims/userdata")?.Value;
                // get the thumbprint claim
                var thumbprintClaim = claims.FirstOrDefault(c => c.Type == @"http://schemas.xmlsoap.org/ws/2005/05/identity/claims/thumbprint")?.Value;

                if (dataClaim == null) return "nouserdata";
                // compare the thumbprint to DeviceID
                if (SessionManager.User.UserDeviceLicenceInfo.DeviceID != thumbprintClaim) return $"invalid device";

                return dataClaim;
            }
            catch (Exception ex)
            {
                LogManager.LogFunctions.Log("ERROR", $"Error in VerifySecureToken: {ex.Message}");
                return "error";
            }
        }


        /// <summary>
        /// This guard is checked and set under the lock. A lock cannot span an await, so the flag
        /// itself marks a check as running until the finally block clears it.
        /// </summary>
        private static bool _clockCheckInProgress = false;
        private static readonly object _clockCheckLock = new object();
        public static async Task CheckSystemClockAsync(CancellationToken cancellationToken = default)
        {
            lock (_clockCheckLock)
            {
                if (_clockCheckInProgress)
                {
                    LogFunctions.Log("DEBUG", "Clock check already in progress, skipping");
                    return;
                }
                _clockCheckInProgress = true;
            }

            try
            {
                LogFunctions.Log("DEBUG", "Starting system clock check...");
                long systemTimestamp = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                // The drift tolerance is in seconds.
                int acceptableDrift = 60;
                // Get network timestamp with shorter timeout
                using (var timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken))
                {
                    // The linked source cancels on the caller's token or after 10 seconds,
                    // whichever comes first. If that cancellation throws, it is caught below and
                    // the flag is set to false.
                    timeoutCts.CancelAfter(TimeSpan.FromSeconds(10)); // 10 second timeout for network calls
                    
                    long? networkTimestamp = await CipherLib.Jwt.GetNetworkUnixTimestampAsync(timeoutCts.Token).ConfigureAwait(false);

                    if (networkTimestamp.HasValue)
                    {
                        // For example, a system time of 1000 and a network time of 1075 give a
                        // drift of 75, which exceeds 60 and triggers a resync. A drift of exactly
                        // 60 counts as in sync.
                        long drift = Math.Abs(systemTimestamp - networkTimestamp.Value);
                        LogFunctions.Log("DEBUG", $"Clock drift: {drift} seconds (acceptable: {acceptableDrift})");
                        
                        if (drift > acceptableDrift)
                        {
                            LogFunctions.Log("ERROR", $"System clock is out of sync by {drift} seconds. Will try to resynchronize");
                            
                            // Run resync in background without blocking
                            _ = Task.Run(async () =>
                            {
                                try
                                {
                                    await ResyncTimeAsync().ConfigureAwait(false);
                                    PririRexData.useNetworkTimestamp = true;
                                    LogFunctions.Log("INFO", "Time resync completed, using network timestamp");
                                }
                                catch (Exception ex)
                                {
                                    LogFunctions.Log("ERROR", $"Time resync failed: {ex.Message}");
                                    // Fallback to network timestamp anyway for this session
                                    PririRexData.useNetworkTimestamp = true;
                                }
                            }, CancellationToken.None);
                        }
                        else
                        {
                            LogFunctions.Log("INFO", "System clock is synchronized");
                            // A small drift switches the timestamp checks back to the local clock.
                            PririRexData.useNetworkTimestamp = false;
                        }
                    }
                    else
                    {
                        LogFunctions.Log("WARNING", "NTP server unavailable, using system timestamp");
                        PririRexData.useNetworkTimestamp = false;
                    }

                    // Use synchronized timestamp for this session
                    long finalTimestamp = PririRexData.useNetworkTimestamp && networkTimestamp.HasValue 
                        ? networkTimestamp.Value 
                        : systemTimestamp;
                }
            }
            catch (OperationCanceledException)
            {
                LogFunctions.Log("WARNING", "Clock check was cancelled");
                PririRexData.useNetworkTimestamp = false;
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", $"Error during clock check: {ex.Message}");
                PririRexData.useNetworkTimestamp = false;
            }
            finally
            {
                // The guard is cleared in finally so the next call can run even after a failure or
                // cancellation.
                lock (_clockCheckLock)
                {
                    _clockCheckInProgress = false;
                }
                LogFunctions.Log("DEBUG", "System clock check completed");
            }
        }

        /// <summary>
        /// The check is only queued on the thread pool, so awaiting this method does not wait for
        /// it. Failures are logged and never reach the caller.
        /// </summary>
        public static async Task CheckSystemClock()
        {
            // Fire and forget - don't block login process
            _ = Task.Run(async () =>
            {
                try
                {
                    await CheckSystemClockAsync().ConfigureAwait(false);
                }
                catch (Exception ex)
                {
                    LogFunctions.Log("ERROR", $"Background clock check failed: {ex.Message}");
                }
            });
        }

        /// <summary>
        /// The script is looked up in the Helpers folder under the app's base directory. Without
        /// admin rights the method only logs and returns, so no script runs. Exceptions are logged
        /// and rethrown, which lets the background task in CheckSystemClockAsync catch them and
        /// still switch to network time.
        /// </summary>
        public static async Task ResyncTimeAsync(CancellationToken cancellationToken = default)
        {
            try
            {
                string scriptPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Helpers", "reSyncTime.ps1");

                // Only need elevation; service might be a user-mode service already running as SYSTEM
                if (!ElevatedPrivileges.IsUserAdmin())
                {
                    LogFunctions.Log("DEBUG", "Requesting elevated time resync via pipe");
                    return;
                }

                // Fallback (if already elevated): run directly
                LogFunctions.Log("DEBUG", "Running time resync script with elevated privileges");
                await PowerShellHelper.RunPowerShellScriptAsync(scriptPath, cancellationToken, 30).ConfigureAwait(false);
            }
            catch (OperationCanceledException)
            {
                LogFunctions.Log("WARNING", "Time resync was cancelled");
                throw;
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "An error occurred while resynchronizing time: " + ex.Message);
                LogFunctions.Log("DEBUG", "Stack Trace: " + ex.StackTrace);
                throw;
            }
        }

        /// <summary>
        /// This is the blocking variant. It runs the script only when already admin and otherwise
        /// does nothing. Errors are logged and swallowed rather than rethrown.
        /// </summary>
        public static async Task ResyncTime()
        {
            try
            {
                string scriptPath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Helpers", "reSyncTime.ps1");

                if (ElevatedPrivileges.IsUserAdmin())
                {
                    PowerShellHelper.RunPowerShellScript(scriptPath);
                    return;
                }
            }
            catch (Exception ex)
            {
                LogFunctions.Log("ERROR", "An error occurred while resynchronizing time: " + ex.Message);
                LogFunctions.Log("DEBUG", "Stack Trace: " + ex.StackTrace);
            }
        }
    }
}
