/*
 * Runs a local DNS server on UDP port 53 that answers queries for blocked domains with a loopback
 * address and relays all other queries to an upstream resolver. At startup, Main sets device and
 * country information, loads and compiles the rules into _compiledRules, and picks the upstream
 * server from the system's network interfaces. It then enters the receive loop, which never
 * returns on its own. Each received packet is handled on the thread pool: it is parsed, matched
 * against the rules in list order, and then either answered locally or forwarded. Counters,
 * recent-block tallies and alert cooldowns are static state shared by those concurrent handlers,
 * guarded by Interlocked or locks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using System.Net.NetworkInformation;

namespace DnsBlockerServer
{
    /// <summary>
    /// All state is static, so the startup code and every query-handling task read and update the
    /// same rule list, upstream address and counters.
    /// </summary>
    public class Program
    {
        // Configuration
        private static readonly string RULES_FILE_PATH = MibeNix.DataLib.PririRexData.ASCommonDataFolder + Path.DirectorySeparatorChar.ToString() + "bds.dat";
        /// <summary>
        /// Custom rules are plain JSON read straight from this file, unlike the main rules file,
        /// which is decrypted before parsing.
        /// </summary>
        private static readonly string CUSTOM_RULES_FILE_PATH = MibeNix.DataLib.PririRexData.ASCommonDataFolder + Path.DirectorySeparatorChar.ToString() + "crules.json";
        private static readonly int DNS_PORT = 53;
        /// <summary>
        /// Set by DetectUpstreamDnsAsync before the server starts; every forwarded query goes to
        /// this address on DNS_PORT.
        /// </summary>
        private static IPAddress UPSTREAM_DNS;
        /// <summary>
        /// Used when no usable system DNS server is found or when detection throws.
        /// </summary>
        private static readonly IPAddress FALLBACK_DNS = IPAddress.Parse("8.8.8.8");
        /// <summary>
        /// Address put in the A record of every blocked answer, so blocked names resolve to the
        /// local machine.
        /// </summary>
        private static IPAddress BLOCK_IP = IPAddress.Parse("127.0.0.1");

        // Domain rules loaded from JSON file
        private static Dictionary<string, List<string>> _domainRules;

        // Compiled rules for faster processing
        private static List<CompiledRule> _compiledRules;

        // UDP listener
        private static UdpClient _server;

        // Optimized lookups
        private static readonly HashSet<string> _exactDomains = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private static readonly List<CompiledRule> _wildcardRules = new List<CompiledRule>();

        // Statistics
        private static long _totalQueries = 0;
        /// <summary>
        /// Both counters are bumped with Interlocked from concurrent handlers; only queries that
        /// parse count toward the total.
        /// </summary>
        private static long _blockedQueries = 0;
        /// <summary>
        /// Set before rule loading, so the uptime that ShowStatistics reports includes load and
        /// detection time.
        /// </summary>
        private static DateTime _startTime;
        /// <summary>
        /// Per-domain block counts since the last statistics print; the dictionary itself is the
        /// lock object, and ShowStatistics clears it after printing.
        /// </summary>
        private static readonly Dictionary<string, int> _recentBlocks = new Dictionary<string, int>();
        // Track last alert time to implement 1-minute cooldown per domain
        private static readonly Dictionary<string, DateTime> _lastAlertSent = new Dictionary<string, DateTime>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Guards _lastAlertSent so that reading and updating a domain's last alert time happen as
        /// one step.
        /// </summary>
        private static readonly object _lastAlertLock = new object();
        private static readonly TimeSpan _alertCooldown = TimeSpan.FromMinutes(1);

        /// <summary>
        /// Startup runs in a fixed order: device ID, country, rules, exit timer, upstream
        /// detection, then the server loop, which keeps this method from returning. The first two
        /// steps swallow their errors so the server still starts; a failure in the later steps
        /// prints a message and waits for a key press.
        /// </summary>
        public static async Task Main(string[] args)
        {
            Console.WriteLine("DNS Blocker Server Starting...");
            try
            {
                // Initialize device ID first
                MibeNix.SessionManager.User.UserDeviceLicenceInfo.DeviceID = await MibeNix.CommonLib.DeviceIdManager.GetDeviceIdAsync();
                Console.WriteLine("Loaded Environment = " + MibeNix.CommonLib.CheckEnv.checkEnvironment().ToString());
            }
            catch (Exception ex)
            {
                Console.WriteLine("Error initializing device ID: " + ex.Message);
            }
            try
            {
                // Country comes from a cached country.info file when present, otherwise from an
                // IP-based lookup; any failure in either path leaves "--".
                string countryfile = Path.Combine(MibeNix.DataLib.PririRexData.ASCommonDataFolder, "country.info");
                if (File.Exists(countryfile))
                {
                    MibeNix.SessionManager.User.UserDeviceLicenceInfo.Country = MibeNix.CommonLib.FileWriteRead.ReadFromFile(countryfile);
                }
                else
                {
                    MibeNix.SessionManager.User.UserDeviceLicenceInfo.Country = MibeNix.CommonLib.getCountry.GetCountryFromIP();
                }
            }
            catch
            {
                MibeNix.SessionManager.User.UserDeviceLicenceInfo.Country = "--";
            }
            try
            {
                _startTime = DateTime.Now;

                // Load domain rules
                await LoadRulesAsync();

                Console.WriteLine("Rules loaded successfully.");

                // Schedule: exit after 4 minutes
                _ = Task.Run(async () =>
                {
                    // 4 minutes
                    await Task.Delay(240000);
                    // Ends the whole process with exit code 2000 once 240000 ms have passed,
                    // whatever queries are in flight; the timer starts before upstream detection
                    // and before the port is bound.
                    Environment.Exit(2000);
                });

                // Detect upstream DNS automatically
                await DetectUpstreamDnsAsync();

                // Start DNS server
                await StartDnsServerAsync();
            }
            catch (Exception ex)
            {
                // Reached if binding port 53 fails, for example when another process already holds
                // it, or if loading throws; the key wait keeps the console open.
                Console.WriteLine($"Error starting DNS server: {ex.Message}");
                Console.WriteLine("Press any key to exit...");
                Console.ReadKey();
            }
        }

        /// <summary>
        /// Collects IPv4, non-loopback DNS addresses from every interface that is up and is not a
        /// loopback interface, in the order the system reports interfaces, and takes the first one
        /// as upstream. With no candidates, or on any exception, FALLBACK_DNS is used instead.
        /// </summary>
        private static async Task DetectUpstreamDnsAsync()
        {
            try
            {
                Console.WriteLine("Detecting system DNS configuration...");

                List<IPAddress> dnsServers = new List<IPAddress>();

                // Get all network interfaces
                var interfaces = NetworkInterface.GetAllNetworkInterfaces()
                    .Where(ni => ni.OperationalStatus == OperationalStatus.Up &&
                        ni.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                    .ToList();

                foreach (var networkInterface in interfaces)
                {
                    var ipProperties = networkInterface.GetIPProperties();

                    // Get DNS servers (IPv4 only for simplicity)
                    var dns = ipProperties.DnsAddresses
                        .Where(ip => ip.AddressFamily == AddressFamily.InterNetwork &&
                                     !IPAddress.IsLoopback(ip) &&
                                     !ip.Equals(IPAddress.Parse("127.0.0.1")))
                        .ToList();

                    dnsServers.AddRange(dns);

                    // Display additional information for debugging
                    if (dns.Count > 0)
                    {
                        Console.WriteLine($"Interface: {networkInterface.Name}");
                        for (int i = 0; i < dns.Count; i++)
                        {
                            Console.WriteLine($"  DNS {i + 1}: {dns[i]}");
                        }
                    }
                }

                // Remove duplicates and filter out our own server
                dnsServers = dnsServers.Distinct()
                    .Where(ip => !ip.Equals(IPAddress.Parse("127.0.0.1")))
                    .ToList();

                // The first candidate is chosen; later candidates are only shown in the log above
                // and are not kept as alternates.
                if (dnsServers.Count >= 2)
                {
                    UPSTREAM_DNS = dnsServers[0];
                    if (UPSTREAM_DNS.Equals(IPAddress.Parse("127.0.0.1")))
                    {
                        UPSTREAM_DNS = dnsServers[1];
                    }
                    Console.WriteLine($"Using Primary system DNS as upstream: {UPSTREAM_DNS}");
                }
                else if (dnsServers.Count == 1)
                {
                    if (dnsServers[0].Equals(IPAddress.Parse("127.0.0.1")))
                    {
                        UPSTREAM_DNS = FALLBACK_DNS;
                        Console.WriteLine($"Only our server found, using fallback: {UPSTREAM_DNS}");
                    }
                    else
                    {
                        UPSTREAM_DNS = dnsServers[0];
                        Console.WriteLine($"Using single system DNS as upstream: {UPSTREAM_DNS}");
                    }
                }
                else
                {
                    UPSTREAM_DNS = FALLBACK_DNS;
                    Console.WriteLine($"No suitable system DNS found, using fallback: {UPSTREAM_DNS}");
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as one from reading interface properties, still leaves
                // UPSTREAM_DNS set, so forwarding has a target.
                Console.WriteLine($"Error detecting system DNS: {ex.Message}");
                Console.WriteLine($"Using fallback DNS: {FALLBACK_DNS}");
                UPSTREAM_DNS = FALLBACK_DNS;
            }
        }

        /// <summary>
        /// Rebuilds _domainRules from scratch, merges the main file and then the custom file into
        /// it, and compiles the result into _compiledRules. Because the custom file is read second,
        /// its entries end up after the main-file rules, and a main-file category named Custom has
        /// them appended.
        /// </summary>
        private static async Task LoadRulesAsync()
        {
            _domainRules = new Dictionary<string, List<string>>();
            // Load main rules
            try
            {
                await LoadRulesFromFile(RULES_FILE_PATH, "main");
            }
            catch
            {
                Console.WriteLine("Error accessing rules files, file might be locked next load should load...");
            }
            // Load custom rules (if exists)
            try
            {
                await LoadCustomRulesFromFile(CUSTOM_RULES_FILE_PATH, "custom");
            }
            catch
            {
                Console.WriteLine("Error accessing rules files, file might be locked next load should load...");
            }
            // Compile all rules for optimized processing
            CompileRules();
            Console.WriteLine($"Loaded {_compiledRules.Count} domain rules from {_domainRules.Count} categories");
        }

        /// <summary>
        /// After decryption, the main file must be a JSON object mapping each category name to a
        /// list of rule patterns, e.g. {"Ads": ["ads.example.com", "*.tracker.net"]}. Decryption or
        /// JSON errors are logged, and this file then contributes no rules, while the custom file
        /// still loads.
        /// </summary>
        private static async Task LoadRulesFromFile(string filePath, string fileType)
        {
            try
            {
                // A missing main file is created empty, so the next start finds it; this run
                // continues with no main rules.
                if (!File.Exists(filePath))
                {
                    Console.WriteLine($"{fileType} rules file not found: {filePath}");
                    Console.WriteLine($"Creating empty {fileType} rules file...");
                    File.WriteAllText(filePath, "");
                    return;
                }

                string json = File.ReadAllText(filePath);

                if (string.IsNullOrWhiteSpace(json))
                {
                    Console.WriteLine($"{fileType} rules file is empty: {filePath}");
                    return;
                }

                string jsondecrypted = MibeNix.CipherLib.PasswordSecurity.DecryptPassword(json, MibeNix.CipherLib.PasswordSecurity.EntropyOption.ForJSONStructure);
                // A JSON null yields an empty dictionary rather than null, so the merge loop below
                // is safe to run.
                var fileRules = JsonConvert.DeserializeObject<Dictionary<string, List<string>>>(jsondecrypted)
                               ?? new Dictionary<string, List<string>>();

                // Merge rules
                foreach (var category in fileRules)
                {
                    // A category seen earlier has its patterns appended; duplicates are kept, so
                    // the same pattern can appear twice in the compiled list.
                    if (_domainRules.ContainsKey(category.Key))
                    {
                        _domainRules[category.Key].AddRange(category.Value);
                    }
                    else
                    {
                        _domainRules[category.Key] = new List<string>(category.Value);
                    }
                }

                Console.WriteLine($"Loaded {fileType} rules: {fileRules.Sum(x => x.Value.Count)} rules from {fileRules.Count} categories");
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Error loading {fileType} rules: {ex.Message}");
            }
        }
        /// <summary>
        /// Reads a plain JSON array of CustomRule objects and keeps the Value of entries whose Type
        /// is exactly "dns" (case-sensitive) and whose Status is 1, dropping blank values. All kept
        /// values go into the single Custom category.
        /// </summary>
        private static async Task LoadCustomRulesFromFile(string filePath, string fileType)
        {
            try
            {
                if (!File.Exists(filePath))
                {
                    Console.WriteLine($"{fileType} rules file not found: {filePath}");
                    Console.WriteLine($"Creating empty {fileType} rules file...");
                    return;
                }

                string json = File.ReadAllText(filePath);

                if (string.IsNullOrWhiteSpace(json))
                {
                    Console.WriteLine($"{fileType} rules file is empty: {filePath}");
                    return;
                }
                var customRuleObjects = JsonConvert.DeserializeObject<List<CustomRule>>(json) ?? new List<CustomRule>();

                // Extract DNS rule values where Type == "dns" and Status == 1
                var dnsRules = customRuleObjects
                    .Where(rule => rule.Type == "dns" && rule.Status == 1) //It is active
                    .Select(rule => rule.Value)
                    .Where(value => !string.IsNullOrWhiteSpace(value))
                    .ToList();

                // With no active DNS entries the Custom category is not created, so the category
                // count in the load message does not change.
                if (dnsRules.Count > 0)
                {
                    if (_domainRules.ContainsKey("Custom"))
                    {
                        _domainRules["Custom"].AddRange(dnsRules);
                    }
                    else
                    {
                        _domainRules["Custom"] = new List<string>(dnsRules);
                    }
                }

                Console.WriteLine($"Loaded {fileType} rules: {dnsRules.Count} DNS rules from {customRuleObjects.Count} total entries");
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Error loading {fileType} rules: {ex.Message}");
            }
        }
        /// <summary>
        /// Turns every pattern of every category into a case-insensitive Regex, in category order
        /// and then list order; that order is the order in which IsBlockedWithRule tests them. A
        /// pattern whose regex fails to build is logged and skipped, so one bad entry does not drop
        /// the rest.
        /// </summary>
        private static void CompileRules()
        {
            _compiledRules = new List<CompiledRule>();
            foreach (var category in _domainRules)
            {
                foreach (string rule in category.Value)
                {
                    try
                    {
                        string regexPattern = ConvertWildcardToRegex(rule);
                        var regex = new Regex(regexPattern, RegexOptions.IgnoreCase);

                        // IsExactMatch is true only for patterns with neither * nor #; such rules
                        // are later compared as plain strings, and their Regex is not consulted.
                        var compiledRule = new CompiledRule
                        {
                            Category = category.Key,
                            OriginalRule = rule,
                            Pattern = regexPattern,
                            IsExactMatch = !rule.Contains('*') && !rule.Contains('#'),
                            Regex = regex
                        };

                        _compiledRules.Add(compiledRule);
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine($"Error compiling rule '{rule}': {ex.Message}");
                    }
                }
            }
        }

        /// <summary>
        /// Maps the rule syntax to an anchored regex by testing the forms in a fixed order, where
        /// the first matching form wins: plain name, #. prefix, * prefix without a dot, one * in
        /// the middle, trailing .*, leading *. groups, then a general fallback. The input is
        /// lower-cased first.
        /// </summary>
        private static string ConvertWildcardToRegex(string wildcard)
        {
            // Convert wildcard pattern to regex and return the regex string
            string pattern = wildcard.ToLowerInvariant();

            // If no wildcards, it's an exact match
            if (!pattern.Contains('*') && !pattern.Contains('#'))
            {
                // Example: ads.example.com becomes ^ads\.example\.com$, which matches only that
                // exact name.
                return "^" + Regex.Escape(pattern) + "$";
            }

            // Handle #. prefix (recursive subdomains)
            if (pattern.StartsWith("#."))
            {
                // Example: #.example.com becomes ^.+\.example\.com$, which matches a.example.com
                // and a.b.example.com but not example.com itself.
                string baseDomain = pattern.Substring(2);
                return "^.+\\." + Regex.Escape(baseDomain) + "$";
            }

            // Handle * prefix without dot (e.g. *tag)
            if (pattern.StartsWith("*") && !pattern.StartsWith("*."))
            {
                // Example: *tag becomes ^.*tag$, which matches tag, mytag and x.y.tag alike, since
                // nothing requires a dot before the suffix.
                string baseDomain = pattern.Substring(1);
                return "^.*" + Regex.Escape(baseDomain) + "$";
            }

            // Single * in the middle (e.g. www.tag*.love)
            if (pattern.Contains("*") && !pattern.StartsWith("*") && !pattern.EndsWith("*"))
            {
                string[] parts = pattern.Split('*');
                if (parts.Length == 2)  // Make sure it's exactly one *
                {
                    //starting                           middle     ending
                    return "^" + Regex.Escape(parts[0]) + ".*" + Regex.Escape(parts[1]) + "$";
                }
            }

            // Handle * wildcards with subdomain support
            if (pattern.EndsWith(".*"))
            {
                // Example: example.* becomes ^example\..*$, which matches example.com and
                // example.co.uk but not example alone.
                string baseDomain = pattern.Substring(0, pattern.Length - 2);
                // Match any subdomains of the base domain
                return "^" + Regex.Escape(baseDomain) + "\\..*$";
            }
            else if (pattern.Contains("*."))
            {
                // Handle patterns like *.example.com
                int wildcardCount = 0;
                // Each leading *. stands for exactly one label; e.g. *.*.example.com counts 2 and
                // yields ^[^.]+\.[^.]+\.example\.com$, which matches a.b.example.com but neither
                // a.example.com nor a.b.c.example.com.
                while (pattern.StartsWith("*."))
                {
                    wildcardCount++;
                    pattern = pattern.Substring(2);
                }

                // Build regex for multiple subdomains (e.g., *.*.example.com)
                string subdomainPattern = string.Join("\\.", Enumerable.Repeat("[^.]+", wildcardCount));
                return "^" + subdomainPattern + "\\." + Regex.Escape(pattern) + "$";
            }
            else
            {
                // General wildcard handling
                string escapedPattern = Regex.Escape(pattern);
                // Restore explicit wildcards
                escapedPattern = escapedPattern.Replace("\\*", ".*");

                // Reached for forms such as ab*: Regex.Escape turns * into \*, which is then
                // widened back to .*, giving ^ab.*$.
                return "^" + escapedPattern + "$";
            }
        }
        /// <summary>
        /// Binds UDP port 53 on all local addresses and receives forever; each datagram goes to a
        /// thread-pool task, so a slow upstream reply does not hold up later queries. The loop ends
        /// only when the process exits, through the Ctrl+C handler or the startup timer.
        /// </summary>
        private static async Task StartDnsServerAsync()
        {
            _server = new UdpClient(DNS_PORT);
            Console.WriteLine($"DNS Blocker Server started on port {DNS_PORT}");
            Console.WriteLine($"Upstream DNS: {UPSTREAM_DNS}");
            Console.WriteLine("Press Ctrl+C to stop server");

            Console.CancelKeyPress += (sender, e) =>
            {
                // Cancelling the default termination lets the handler print statistics and close
                // the socket before it exits with code 0.
                e.Cancel = true;
                Console.WriteLine("\nShutting down server...");
                ShowStatistics();
                _server?.Close();
                Environment.Exit(0);
            };

            while (true)
            {
                try
                {
                    var result = await _server.ReceiveAsync();

                    // Fire-and-forget processing; pass the received packet directly to avoid extra lookups
                    _ = Task.Run(() => ProcessDnsQueryAsync(result.Buffer, result.RemoteEndPoint));
                }
                catch (Exception ex)
                {
                    // A failed receive is logged and the loop goes on, so one bad datagram does
                    // not stop the server.
                    Console.WriteLine($"Error receiving packet: {ex.Message}");
                }
            }
        }

        /// <summary>
        /// Handles one datagram: unparseable packets are relayed upstream unchanged and are not
        /// counted; parsed ones are counted, matched, and then answered locally when blocked or
        /// relayed otherwise. The client's own bytes are what gets forwarded, so the upstream reply
        /// carries the client's query ID. When upstream gives no reply within the timeout, the
        /// client receives nothing.
        /// </summary>
        private static async Task ProcessDnsQueryAsync(byte[] query, IPEndPoint clientEndPoint)
        {
            try
            {
                // Parse DNS query to get domain name
                var parsedQuery = ParseDnsQuery(query);
                if (parsedQuery == null)
                {
                    // Forward invalid queries to upstream
                    var invalidResponse = await ForwardQueryAsync(query);
                    if (invalidResponse != null)
                    {
                        await _server.SendAsync(invalidResponse, invalidResponse.Length, clientEndPoint);
                    }
                    return;
                }

                // Cheapest path first: basic count increment
                Interlocked.Increment(ref _totalQueries);

                // Rule matching
                var (isBlocked, matchedRule, appCategory) = IsBlockedWithRule(parsedQuery.Domain);

                if (isBlocked)
                {
                    // Handle blocked domain
                    Interlocked.Increment(ref _blockedQueries);
                    // Logging happens before the reply is built, so the tally and alert
                    // bookkeeping run even if building or sending the reply fails.
                    LogBlockedDomain(parsedQuery.Domain, clientEndPoint, matchedRule, appCategory);

                    var blockedResponse = CreateBlockedResponse(query, parsedQuery);
                    if (blockedResponse != null)
                    {
                        await _server.SendAsync(blockedResponse, blockedResponse.Length, clientEndPoint);
                    }
                    else
                    {
                        // Fallback: forward to upstream if no response could be built
                        var fallbackResponse = await ForwardQueryAsync(query);
                        if (fallbackResponse != null)
                        {
                            await _server.SendAsync(fallbackResponse, fallbackResponse.Length, clientEndPoint);
                        }
                    }
                }
                else
                {
                    // Not blocked -> forward query to upstream
                    var upstreamResponse = await ForwardQueryAsync(query);
                    if (upstreamResponse != null)
                    {
                        await _server.SendAsync(upstreamResponse, upstreamResponse.Length, clientEndPoint);
                    }
                }
            }
            catch (SocketException ex) when (ex.SocketErrorCode == SocketError.TimedOut)
            {
                // Timeout - server not responding fast enough
            }
            catch (Exception ex)
            {
                // Ignore connection reset/abort errors
                if (!IsConnectionResetError(ex))
                {
                    // Errors are caught per query, so a failure in one handler does not reach the
                    // receive loop.
                    Console.WriteLine($"Error processing query: {ex.Message}");
                }
            }
        }

        /// <summary>
        /// Skips the fixed 12-byte header and reads the first question's name, then its 2-byte type
        /// and 2-byte class, both big-endian; e.g. type bytes 0x00 0x01 give 1, an A query. Packets
        /// shorter than 12 bytes, a name ending too close to the end, or any exception yield null.
        /// </summary>
        private static DnsQuery ParseDnsQuery(byte[] data)
        {
            try
            {
                if (data.Length < 12) return null;

                int offset = 12; // Skip DNS header
                var domain = ReadDomainName(data, ref offset);

                if (offset + 4 > data.Length) return null;

                var type = (ushort)((data[offset] << 8) | data[offset + 1]);
                var dnsClass = (ushort)((data[offset + 2] << 8) | data[offset + 3]);

                return new DnsQuery
                {
                    Domain = domain,
                    Type = type,
                    Class = dnsClass
                };
            }
            catch
            {
                return null;
            }
        }

        private static string ReadDomainName(byte[] data, ref int offset)
        {
            int length = default;
            int nameStart = offset;
            List<string> labels = new List<string>();

            while (offset < data.Length && (length = data[offset]) != 0)
            {
                if ((length & 0xC0) == 0xC0) // Pointer to another offset
                {
                    // Example: bytes 0xC0 0x0C give pointer 12, the start of the first question
                    // name.
                    int pointer = ((length & 0x3F) << 8) | data[offset + 1];
                    // Compression pointers must refer to a name that starts earlier in the message
                    if (pointer >= nameStart)
                        throw new InvalidDataException("Invalid DNS compression pointer.");
                    // Only the two pointer bytes are consumed at the caller's position; the nested
                    // read moves offset elsewhere, so it is restored afterwards. Each nested call
                    // starts strictly earlier than the one before it, which bounds the recursion.
                    int savedOffset = offset + 2;
                    offset = pointer;
                    string nested = ReadDomainName(data, ref offset);
                    offset = savedOffset;
                    labels.Add(nested);
                    break;
                }

                offset++; // Skip the length byte
                // A label that would run past the buffer stops decoding, returning the labels read
                // so far; ParseDnsQuery's bounds check on offset then decides whether the query is
                // usable.
                if (offset + length > data.Length) break;

                string label = Encoding.UTF8.GetString(data, offset, length);
                labels.Add(label);
                offset += length;
            }

            // Skip null terminator
            if (offset < data.Length && data[offset] == 0)
                offset++;

            return string.Join(".", labels);
        }
        /// <summary>
        /// Tests the lower-cased name against _compiledRules in order and returns the first
        /// matching rule with its category; a null or empty name is never blocked. Exact rules use
        /// a case-insensitive string comparison, and wildcard rules use their Regex. A rule that
        /// throws is logged and skipped, and the scan goes on.
        /// </summary>
        private static (bool IsBlocked, string MatchedRule, string AppCategory) IsBlockedWithRule(string domain)
        {
            if (string.IsNullOrEmpty(domain)) return (false, null, null);

            domain = domain.ToLowerInvariant();

            // Only use compiled regex rules
            foreach (var rule in _compiledRules)
            {
                try
                {
                    if (rule.IsExactMatch)
                    {
                        if (string.Equals(domain, rule.OriginalRule, StringComparison.OrdinalIgnoreCase))
                            return (true, rule.OriginalRule, rule.Category);
                    }
                    else
                    {
                        if (rule.Regex.IsMatch(domain))
                            return (true, rule.OriginalRule, rule.Category);
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine($"Error matching rule '{rule.OriginalRule}': {ex.Message}");
                }
            }

            return (false, null, null);
        }

        /// <summary>
        /// Wrapper that keeps only the yes/no result and drops the matched rule and category.
        /// </summary>
        private static bool IsBlocked(string domain)
        {
            return IsBlockedWithRule(domain).IsBlocked;
        }

        private static byte[] CreateBlockedResponse(byte[] originalQuery, DnsQuery query)
        {
            try
            {
                // The reply starts as a copy of the query's header and question, so the ID and the
                // question stay as the client sent them; records after the question (an EDNS OPT
                // record, say) are left out, so the answer follows the question directly.
                int questionEnd = 12;
                while (originalQuery[questionEnd] != 0) questionEnd += originalQuery[questionEnd] + 1;
                var response = new List<byte>(originalQuery.Take(questionEnd + 5));
                // Zeroing bytes 8 to 11 sets the authority and additional counts to 0, matching
                // the trimmed copy.
                response[8] = response[9] = response[10] = response[11] = 0x00;

                // Set response flags
                response[2] = (byte)(response[2] | 0x84); // Set QR and AA flags
                response[3] = (byte)(response[3] & 0x7F); // Clear RA bit

                // One answer for an A query; other types get an empty answer section
                response[6] = 0x00;
                // Bytes 6 and 7 hold the answer count: 1 for type 1 (A) and 0 otherwise, so AAAA
                // and other types receive an empty answer section.
                response[7] = (byte)(query.Type == 1 ? 0x01 : 0x00);

                // Add answer record
                if (query.Type == 1) // A record
                {
                    // Pointer to domain name in question section
                    response.AddRange(new byte[] { 0xC0, 0x0C });

                    // Type A
                    response.AddRange(new byte[] { 0x00, 0x01 });

                    // Class IN
                    response.AddRange(new byte[] { 0x00, 0x01 });

                    // TTL (300 seconds)
                    response.AddRange(new byte[] { 0x00, 0x00, 0x01, 0x2C });

                    // Data length (4 bytes for IPv4)
                    response.AddRange(new byte[] { 0x00, 0x04 });

                    // IP address
                    response.AddRange(BLOCK_IP.GetAddressBytes());
                }

                return response.ToArray();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Opens a fresh UDP socket per query, so each reply is read only by the handler that sent
        /// the query; it sends the raw bytes to UPSTREAM_DNS on port 53 and waits up to 5000 ms for
        /// one datagram. Timeouts and errors return null, and reset or aborted errors are not
        /// logged.
        /// </summary>
        private static async Task<byte[]> ForwardQueryAsync(byte[] query)
        {
            try
            {
                // Create a new UDP client with appropriate timeout
                using (var upstreamClient = new UdpClient())
                {
                    // Set reasonable timeout

                    upstreamClient.Client.ReceiveTimeout = 5000;


                    await upstreamClient.SendAsync(query, query.Length, new IPEndPoint(UPSTREAM_DNS, DNS_PORT));
                    // ReceiveAsync ignores ReceiveTimeout, so the wait is bounded here; closing
                    // the client ends the pending receive.
                    var receive = upstreamClient.ReceiveAsync();
                    if (await Task.WhenAny(receive, Task.Delay(upstreamClient.Client.ReceiveTimeout)) != receive) return null;
                    var result = await receive;
                    return result.Buffer;
                }
            }
            catch (SocketException ex) when (ex.SocketErrorCode == SocketError.TimedOut)
            {
                // Timeout - upstream server not responding
                return null;
            }
            catch (Exception ex)
            {
                // Ignore connection reset/abort errors
                if (!IsConnectionResetError(ex))
                {
                    Console.WriteLine($"Error forwarding query to upstream DNS: {ex.Message}");
                }
                return null;
            }
        }

        /// <summary>
        /// Prints uptime, totals, block rate and queries per second, then the five most-blocked
        /// domains since the last print, and clears those tallies; the total counters are not
        /// reset. Example: 1,200 queries with 300 blocked over 600 s print 25.0% and QPS 2.0.
        /// </summary>
        private static void ShowStatistics()
        {
            var uptime = DateTime.Now - _startTime;
            var qps = _totalQueries / uptime.TotalSeconds;
            var blockRate = _totalQueries > 0 ? (_blockedQueries * 100.0 / _totalQueries) : 0;

            Console.WriteLine("\n=== DNS Statistics (Uptime: {0:hh\\:mm\\:ss}) ===", uptime);
            Console.WriteLine($"Total: {_totalQueries:N0} | Blocked: {_blockedQueries:N0} ({blockRate:F1}%) | QPS: {qps:F1}");

            lock (_recentBlocks)
            {
                if (_recentBlocks.Count > 0)
                {
                    var topBlocked = _recentBlocks.OrderByDescending(x => x.Value).Take(5);
                    Console.WriteLine("Top Blocked Domains:");
                    foreach (var domain in topBlocked)
                    {
                        Console.WriteLine($"  {domain.Key}: {domain.Value} attempts");
                    }
                }
                // After clearing, the next print and the console echo limit in LogBlockedDomain
                // both start counting from zero again.
                _recentBlocks.Clear();
            }
            Console.WriteLine();
        }
        /// <summary>
        /// Treats a reset or an abort as expected noise, detected either by message text or by the
        /// SocketException error code, so callers skip logging it.
        /// </summary>
        private static bool IsConnectionResetError(Exception ex)
        {
            // Check for common connection reset error messages
            string message = ex.Message.ToLowerInvariant();

            // Spanish Windows error message for a reset connection
            if (message.Contains("conexión") && message.Contains("interrump"))
                return true;

            // English equivalent
            if (message.Contains("connection") && message.Contains("reset"))
                return true;

            // Connection aborted
            if (message.Contains("connection") && message.Contains("abort"))
                return true;

            // Check for SocketException with ConnectionReset or ConnectionAborted
            if (ex is SocketException socketEx &&
               (socketEx.SocketErrorCode == SocketError.ConnectionReset ||
                socketEx.SocketErrorCode == SocketError.ConnectionAborted))
                return true;

            return false;
        }

        /// <summary>
        /// Records one block: it bumps the domain's tally, echoes the line to the console only for
        /// the first two blocks since the last statistics print, and sends at most one alert per
        /// domain per minute. Example: a domain blocked at 0 s, 20 s and 70 s prints twice and
        /// alerts at 0 s and 70 s.
        /// </summary>
        private static void LogBlockedDomain(string domain, IPEndPoint client, string matchedRule, string appCategory)
        {
            string timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
            string logMessage = $"[{timestamp}] BLOCKED: {domain} (dnsrule: {matchedRule} - apprule: {appCategory}) (from {client.Address})";

            // Track frequently blocked domains
            int count;
            lock (_recentBlocks)
            {
                if (_recentBlocks.TryGetValue(domain, out count))
                {
                    count++;
                    _recentBlocks[domain] = count;
                }
                else
                {
                    _recentBlocks[domain] = 1;
                    count = 1;
                }
            }

            if (count <= 2) Console.WriteLine(logMessage);

            // Send an alert only when there isn't one for this domain in the last minute
            var now = DateTime.UtcNow;
            bool shouldSendAlert = false;
            lock (_lastAlertLock)
            {
                // Check and update happen under one lock, so two handlers blocking the same domain
                // at once send only one alert; UTC time keeps local clock shifts from changing the
                // wait.
                if (!_lastAlertSent.TryGetValue(domain, out var lastSent) || (now - lastSent) >= _alertCooldown)
                {
                    _lastAlertSent[domain] = now;
                    shouldSendAlert = true;
                }
            }

            if (shouldSendAlert)
            {
                try
                {
                    // The alert runs on its own task and is not awaited; the catch below sees only
                    // a failure to start the task, not one raised by the alert call.
                    _ = Task.Run(async () =>
                   await MibeNix.SessionManager.Alerter.sendAlert("dns", appCategory, MibeNix.SessionManager.User.UserDeviceLicenceInfo.Country, domain));
                }
                catch
                {

                }
            }
        }
    }
}
