using System;
using System.Net;
using System.Net.Sockets;
using System.Security.Claims;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.IdentityModel.Tokens;
using System.IdentityModel.Tokens.Jwt;
using Microsoft.IdentityModel.Logging;
using MibeNix.LogManager;
using MibeNix.DataLib;

namespace MibeNix.CipherLib
{
    public static class Jwt
    {
        /// <summary>
        /// The same value signs the tokens made by GenerateJwtToken. ValidateJwtToken only accepts
        /// them if the caller passes this value as secretKey.
        /// </summary>
        public const string sct = "<JWT_SIGNING_SECRET>";

        /// <summary>
        /// MinValue makes the first cache check fail, so the first call always queries the network.
        /// </summary>
        static DateTime _cacheExpiry = DateTime.MinValue;
        static readonly TimeSpan CacheDuration = TimeSpan.FromMinutes(5);

        // Add thread-safety for cached timestamp
        static readonly object _cacheLock = new object();

        /// <summary>
        /// The last NTP result in Unix seconds. It is read and written only under _cacheLock,
        /// together with _cacheExpiry.
        /// </summary>
        static long? _cachedNetworkTimestamp;

        /// <summary>
        /// Generates a JWT and returns the token.
        /// </summary>
        public static async Task<string> GenerateJwtToken(string userdata, string deviceid)
        {
            // Get security key
            var secretKey = new SymmetricSecurityKey(System.Text.Encoding.UTF8.GetBytes(sct));
            // Prepare secret key
            var signinCredentials = new SigningCredentials(secretKey, SecurityAlgorithms.HmacSha256);

            // Define the claims for the token
            var claims = new[]
            {
                new Claim(ClaimTypes.UserData, userdata),
                new Claim(ClaimTypes.Thumbprint, deviceid),
                new Claim(JwtRegisteredClaimNames.Jti, Guid.NewGuid().ToString()) // Add a unique token ID (optional but good for tracking)
            };

            // Create token that will expire in 7 days
            var tokenOptions = new JwtSecurityToken(
            issuer: "valnelin.com",
            audience: "PririRex",
            claims: claims,
            expires: DateTime.Now.AddDays(7),
            signingCredentials: signinCredentials);

            // Serialize token
            var tokenString = new JwtSecurityTokenHandler().WriteToken(tokenOptions);

            // Nothing is awaited, so the method finishes at once. It is async only for the Task
            // return type.
            return tokenString;
        }

        /// <summary>
        /// Gets a Unix Timestamp from the pool.ntp.org NTP server.
        /// Used to compare timestamp and JWT expiry to account for users
        /// who have their timestamps not synced.
        /// </summary>
        public static async Task<long?> GetNetworkUnixTimestampAsync(CancellationToken cancellationToken = default)
        {
            // Check cache first
            lock (_cacheLock)
            {
                // A cached value is served for up to CacheDuration (5 minutes) after it was
                // fetched. It is not moved forward by the time elapsed since then.
                if (_cachedNetworkTimestamp.HasValue && DateTime.UtcNow < _cacheExpiry)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, "Using cached network timestamp");
                    return _cachedNetworkTimestamp;
                }
            }

            try
            {
                // The linked source ends the wait when the caller cancels or after 5 seconds,
                // whichever comes first.
                using var timeoutCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
                timeoutCts.CancelAfter(TimeSpan.FromSeconds(5));

                // Prepare the NTP request packet
                byte[] ntpData = new byte[48];
                // Only the first byte is set. The other 47 bytes of the 48-byte request stay zero.
                ntpData[0] = 0x1B; // LI = 0, VN = 3, Mode = 3 (client)

                var ntpServer = "pool.ntp.org";
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Resolving NTP server: {ntpServer}");

                // DNS is not covered by timeoutCts, so a slow lookup can take longer than the
                // 5-second limit.
                var addresses = await Dns.GetHostAddressesAsync(ntpServer)
                    .ConfigureAwait(false);

                if (addresses.Length == 0)
                {
                    LogFunctions.Log(LogFunctions.LogType.ERROR, "No IP addresses found for NTP server");
                    return null;
                }

                // Only one address is tried: the first IPv4 one, since the socket below is IPv4.
                // With none, Connect throws and the method returns null.
                var ipEndPoint = new IPEndPoint(Array.Find(addresses, a => a.AddressFamily == AddressFamily.InterNetwork) ?? addresses[0], 123);
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Connecting to NTP server: {ipEndPoint}");

                using var socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
                // These blocking timeouts (in ms) limit Send and Receive inside Task.Run. The
                // token is only checked between calls, so it cannot stop a call that is already
                // blocked.
                socket.ReceiveTimeout = 3000;
                socket.SendTimeout = 3000;

                // WORKAROUND: Use Task.Run instead of async/await with sockets
                await Task.Run(() =>
                {
                    // The outer token (passed into GetNetworkUnixTimestampAsync) can still cancel.
                    // Inner operations are quick; creating a second CTS with a 5s timeout is here to limit overdone attempts.
                    timeoutCts.Token.ThrowIfCancellationRequested();
                    socket.Connect(ipEndPoint);

                    timeoutCts.Token.ThrowIfCancellationRequested();
                    socket.Send(ntpData);

                    timeoutCts.Token.ThrowIfCancellationRequested();
                    // The reply overwrites the request buffer. A reply shorter than 48 bytes
                    // leaves request bytes in the rest of the buffer.
                    socket.Receive(ntpData);
                }, timeoutCts.Token).ConfigureAwait(false);

                // Parse NTP timestamp
                ulong intPart = BitConverter.ToUInt32(ntpData, 40);
                // Bytes 40 to 43 hold the whole seconds of the server's transmit time in
                // big-endian order. BitConverter reads little-endian, so the bytes are reversed.
                intPart = SwapEndianness(intPart);

                // NTP timestamp is seconds since 1900, convert to Unix timestamp (seconds since 1970)
                long timestamp = (long)intPart - 2208988800L;

                // Cache the result - thread-safe update
                lock (_cacheLock)
                {
                    // Only successful replies are cached. On failure the cache stays as it was and
                    // null is returned.
                    _cachedNetworkTimestamp = timestamp;
                    _cacheExpiry = DateTime.UtcNow.Add(CacheDuration);
                }

                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Network timestamp retrieved: {timestamp}");
                return timestamp;
            }
            catch (OperationCanceledException)
            {
                LogFunctions.Log(LogFunctions.LogType.WARNING, "NTP request was cancelled or timed out");
                return null;
            }
            catch (SocketException ex)
            {
                LogFunctions.Log(LogFunctions.LogType.WARNING, $"Socket error getting network timestamp: {ex.Message}");
                return null;
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.WARNING, $"Error getting network timestamp: {ex.Message}");
                return null;
            }
        }

        /// <summary>
        /// Never queries the network, so it can only return a value after the async version has
        /// filled the cache within the last 5 minutes.
        /// </summary>
        public static long? GetNetworkUnixTimestamp()
        {
            // Return cached value if available
            lock (_cacheLock)
            {
                if (_cachedNetworkTimestamp.HasValue && DateTime.UtcNow < _cacheExpiry)
                {
                    return _cachedNetworkTimestamp;
                }
            }

            // If no cache, return null instead of trying async operations
            LogFunctions.Log(LogFunctions.LogType.DEBUG, "No cached network timestamp available, use async version");
            return null;
        }

        /// <summary>
        /// Reverses the four low bytes, e.g. 0x11223344 becomes 0x44332211. Any bits above 32 are
        /// dropped.
        /// </summary>
        private static uint SwapEndianness(ulong x)
        {
            return (uint)(((x & 0x000000ff) << 24) +
                           ((x & 0x0000ff00) << 8) +
                           ((x & 0x00ff0000) >> 8) +
                           ((x & 0xff000000) >> 24));
        }

        /// <summary>
        /// Always returns a value. If the NTP query fails, it falls back to local UTC, so network
        /// time is only used when it is available.
        /// </summary>
        public static async Task<long> GetServerTimeAsync(CancellationToken cancellationToken = default)
        {
            if (PririRexData.useNetworkTimestamp)
            {
                LogFunctions.Log(LogFunctions.LogType.DEBUG, "Using SERVER timestamp to validate JWT as local time is not synced");
                var networkTime = await GetNetworkUnixTimestampAsync(cancellationToken).ConfigureAwait(false);
                if (!networkTime.HasValue)
                {
                    LogFunctions.Log(LogFunctions.LogType.ERROR, "Failed to retrieve network timestamp, falling back to local.");
                    return DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                }
                return networkTime.Value;
            }
            return DateTimeOffset.UtcNow.ToUnixTimeSeconds();
        }

        /// <summary>
        /// Synchronous version. It uses only the cache and falls back to local UTC, so it never
        /// blocks on the network.
        /// </summary>
        public static long GetServerTime()
        {
            if (PririRexData.useNetworkTimestamp)
            {
                LogFunctions.Log(LogFunctions.LogType.DEBUG, "Using SERVER timestamp to validate JWT as local time is not synced");
                var networkTime = GetNetworkUnixTimestamp(); // This now returns cached value only
                if (!networkTime.HasValue)
                {
                    LogFunctions.Log(LogFunctions.LogType.ERROR, "Failed to retrieve cached network timestamp, using local.");
                    return DateTimeOffset.UtcNow.ToUnixTimeSeconds();
                }
                return networkTime.Value;
            }
            return DateTimeOffset.UtcNow.ToUnixTimeSeconds();
        }

        /// <summary>
        /// Converts a Unix Timestamp to DateTime
        /// </summary>
        public static DateTime ConvertUnixTimeToDateTime(long unixTimeSeconds)
        {
            // Always returns UTC, to match the UTC ValidTo and ValidFrom values of the token.
            return DateTimeOffset.FromUnixTimeSeconds(unixTimeSeconds).UtcDateTime;
        }

        /// <summary>
        /// Validates a JWT access token against its secret key
        /// </summary>
        /// <param name="token"></param>
        /// <param name="secretKey"></param>
        public static ClaimsPrincipal? ValidateJwtToken(string token, string secretKey)
        {
            // Must be the same secret that signed the token, e.g. sct for tokens made by
            // GenerateJwtToken.
            var key = new SymmetricSecurityKey(Encoding.UTF8.GetBytes(secretKey));

            // This 30-minute margin is used by the manual expiry check below, because the
            // library's own lifetime check is turned off.
            TimeSpan clockSkew = TimeSpan.FromMinutes(30);

            var validationParameters = new TokenValidationParameters
            {
                // Specify validation parameters here
                ValidateIssuer = true, ValidIssuer = "valnelin.com",
                ValidateAudience = true, ValidAudience = "PririRex",
                ValidateLifetime = false, // We check Lifetime explicitly so we can account for
                                          // cases where users have TimeSync turned off
                // Proceed to check claims if lifetime is valid
                ValidateIssuerSigningKey = true, IssuerSigningKey = key,
                RequireSignedTokens = true,
                ClockSkew = clockSkew
            };

            try
            {
                IdentityModelEventSource.ShowPII = true;
                var tokenHandler = new JwtSecurityTokenHandler();

                // If the network timestamp is enabled, use that instead of the local one.

                long serverTimestamp = GetServerTime() as long? ?? 0;
                DateTime serverTime = ConvertUnixTimeToDateTime(serverTimestamp);

                // Manually check if the token is valid
                var jwtToken = tokenHandler.ReadJwtToken(token);
                // Only expiry is checked by hand here. With the 30-minute margin, a token is still
                // accepted up to 30 minutes after ValidTo.
                if (jwtToken.ValidTo < serverTime.Subtract(clockSkew))
                {
                    // The error text must keep "token is expired", because the catch block picks
                    // its log level by matching that substring.
                    throw new SecurityTokenException("The token is expired.");
                }

                // A bad signature, issuer or audience throws here and ends in the catch, which
                // returns null.
                var principal = tokenHandler.ValidateToken(token, validationParameters, out SecurityToken validatedToken);

                if (!tokenHandler.CanReadToken(token))
                {
                    throw new SecurityTokenException("Invalid token format.");
                }

                // The HS256 check runs after the signature check, so a token signed with another
                // algorithm is rejected even if its key is valid.
                if (validatedToken is not JwtSecurityToken jwtSecurityToken ||
                    !jwtSecurityToken.Header.Alg.Equals("HS256", StringComparison.InvariantCultureIgnoreCase))
                {
                    throw new SecurityTokenException("Invalid token algorithm");
                }

                return principal;
            }
            catch (Exception ex)
            {
                // Failures are told apart by their message text, so changing the thrown messages
                // changes how they are logged. Every path returns null.
                if (ex.Message.Contains("token is expired"))
                {
                    LogFunctions.Log(LogFunctions.LogType.INFO, $"Login Token Expired: {ex.Message}");
                    return null;
                }
                else if (ex.Message.Contains("token is not yet valid"))
                {
                    LogFunctions.Log(LogFunctions.LogType.ERROR, $"Login Token Validation Error: {ex.Message}");
                    return null;
                }
                else
                {
                    // Log the error message
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Token validation failed: {ex.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                    // Log inner exception if it exists
                    if (ex.InnerException != null)
                    {
                        LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                        LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                    }

                    return null;
                }
            }
        }

        /// <summary>
        /// Validates a JWT access token against its public key
        /// </summary>
        /// <param name="token"></param>
        /// <param name="pem"></param>
        public static ClaimsPrincipal? ValidateJwtPemToken(string token, string pem)
        {
            // Uses an RSA Helper that decodes the X509 PEM format this time
            var rsa = RsaHelper.CreateRsaProviderFromPublicKey(pem);
            var key = new RsaSecurityKey(rsa);

            TimeSpan clockSkew = TimeSpan.FromMinutes(30);

            var validationParameters = new TokenValidationParameters
            {
                // Specify validation parameters here
                ValidateIssuer = true,
                ValidIssuer = "valnelin.com",
                ValidateAudience = true,
                ValidAudience = "IntelliGuard",
                ValidateLifetime = false,  // We check Lifetime explicitly so we can account for
                                           // cases where users have TimeSync turned off
                // Proceed to check claims if lifetime is valid
                ValidateIssuerSigningKey = true,
                IssuerSigningKey = key,
                RequireSignedTokens = true,
                ClockSkew = clockSkew  // 30 minutes
            };

            try
            {
                var tokenHandler = new JwtSecurityTokenHandler();
                long serverTimestamp = GetServerTime() as long? ?? 0;
                var serverTime = ConvertUnixTimeToDateTime(serverTimestamp);

                // Manually check if the token is valid
                var jwtToken = tokenHandler.ReadJwtToken(token);
                // Unlike ValidateJwtToken, this method also checks not-before, with the same
                // 30-minute margin in both directions.
                if (jwtToken.ValidFrom > serverTime.Add(clockSkew))
                {
                    throw new SecurityTokenException("The token is not yet valid.");
                }

                if (jwtToken.ValidTo < serverTime.Subtract(clockSkew))
                {
                    throw new SecurityTokenException("The token is expired.");
                }

                var principal = tokenHandler.ValidateToken(token, validationParameters, out SecurityToken validatedToken);

                if (!tokenHandler.CanReadToken(token))
                {
                    throw new SecurityTokenException("Invalid token format.");
                }

                // Requires RS256, which matches the RSA key built from the PEM above.
                if (validatedToken is not JwtSecurityToken jwtSecurityToken ||
                    !jwtSecurityToken.Header.Alg.Equals("RS256", StringComparison.InvariantCultureIgnoreCase))
                {
                    throw new SecurityTokenException("Invalid token algorithm");
                }

                return principal;
            }
            catch (Exception ex)
            {
                if (ex.Message.Contains("token is expired"))
                {
                    LogFunctions.Log(LogFunctions.LogType.INFO, $"Login Token Expired: {ex.Message}");
                    return null;
                }
                else if (ex.Message.Contains("token is not yet valid"))
                {
                    LogFunctions.Log(LogFunctions.LogType.ERROR, $"Login Token Validation Error: {ex.Message}");
                    return null;
                }
                else
                {
                    // Log the error message
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Token validation failed: {ex.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                    // Log inner exception if it exists
                    if (ex.InnerException != null)
                    {
                        LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                        LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                    }

                    return null;
                }
            }
        }
    }
}
