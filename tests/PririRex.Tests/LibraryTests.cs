/*
 * Tests the shared library: hashing, JWT validation with an HMAC secret or an RSA PEM key, network
 * time, password encryption and hashing, environment selection, registry helpers, the named-pipe
 * client and function invoker, PowerShell execution, the watchlist file and logging. Ntp controls
 * a separately launched time server and clears Jwt's time cache, so a test controls the clock
 * offset it sees. Callable supplies methods marked PipeCallable for FunctionInvoker. Tests that
 * need another user profile, or a library copy without its configuration, run code in a new
 * process through PanelStub.CSharp.
 */
using System;
using System.Diagnostics;
using System.IdentityModel.Tokens.Jwt;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Security.Claims;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using MibeNix.CipherLib;
using MibeNix.CommonLib;
using MibeNix.DataLib;
using MibeNix.IPC;
using MibeNix.LogManager;
using Microsoft.IdentityModel.Tokens;
using Microsoft.Win32;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>The NTP stand-in as the tests see it, started with the clock offset a test wants.</summary>
    public static class Ntp
    {
        /// <summary>
        /// First kills any running server so only one answers. It then launches NtpServer.exe under
        /// mono with the offset as its argument and gives it one second before returning.
        /// </summary>
        public static void Start(double offsetSeconds)
        {
            Stop();
            Process.Start(new ProcessStartInfo("mono", $"\"{Path.Combine(PanelStub.BuildDir, "NtpServer.exe")}\" {offsetSeconds}")
            { UseShellExecute = false, RedirectStandardOutput = true });
            System.Threading.Thread.Sleep(1000);
        }

        /// <summary>
        /// pkill -f matches on the whole command line, so every process whose arguments contain
        /// NtpServer.exe is ended. WaitForExit makes the kill finish before the next step.
        /// </summary>
        public static void Stop() => Process.Start("pkill", "-f NtpServer.exe").WaitForExit();

        /// <summary>Lets the next network-time call ask the server instead of Jwt's five-minute cache.</summary>
        public static void ExpireCache() =>
            typeof(Jwt).GetField("_cacheExpiry", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).SetValue(null, DateTime.MinValue);
    }

    /// <summary>
    /// Methods exposed to FunctionInvoker. Echo is registered under its own name, Add under the
    /// explicit name add, and Fail always throws so the invoker's error path can be tested.
    /// </summary>
    public static class Callable
    {
        [PipeCallable] public static string Echo(string text) => text;
        [PipeCallable("add")] public static int Add(int a, int b) => a + b;
        [PipeCallable] public static bool Fail() => throw new InvalidOperationException("broken");
    }

    /// <summary>PririRex.CommonLib.dll (001, 002, 004, 007, 010).</summary>
    public class LibraryTests
    {
        [Fact]
        public void HashesGiveTheStandardDigests()
        {
            // Expected lowercase hex digests of "abc" for SHA-256 and SHA-1.
            Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", Hash.ComputeSha256Hash("abc"));
            Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", Hash.ComputeSha1Hash("abc"));
            // The expected value has 64 hex digits, that is a 32-byte MAC, in the same lowercase
            // hex.
            Assert.Equal("f7bc83f430538424b13298e6aa6fb143ef4d59a14946175997479dbc2d1a3cd8",
                Hash.ComputeHmacHash("The quick brown fox jumps over the lazy dog", "key"));
            // A nonce is 64 lowercase hex digits, and two calls must give different values.
            string nonce = Hash.GenerateNonce();
            Assert.Matches("^[0-9a-f]{64}$", nonce);
            Assert.NotEqual(nonce, Hash.GenerateNonce());
        }

        [Fact]
        public async Task TokensRoundTripAndBadOnesAreRefused()
        {
            string token = await Jwt.GenerateJwtToken("user-data", "device-1");
            // Validation with the matching secret returns a principal whose claims carry both
            // inputs, under UserData and Thumbprint.
            var principal = Jwt.ValidateJwtToken(token, Jwt.sct);
            Assert.Equal("user-data", principal.FindFirst(ClaimTypes.UserData).Value);
            Assert.Equal("device-1", principal.FindFirst(ClaimTypes.Thumbprint).Value);

            // A wrong secret yields null rather than an exception.
            Assert.Null(Jwt.ValidateJwtToken(token, "<ANOTHER_SECRET_VALUE>"));
            string[] parts = token.Split('.');
            // Keeps the original header and signature but swaps in a payload with a far-future
            // exp, so the signature no longer matches.
            string tampered = parts[0] + "." + Base64UrlEncoder.Encode("{\"aud\":\"PririRex\",\"iss\":\"valnelin.com\",\"exp\":9999999999}") + "." + parts[2];
            Assert.Null(Jwt.ValidateJwtToken(tampered, Jwt.sct));

            // Signs tokens directly with the same secret as an HMAC-SHA256 key, so only the
            // audience and expiry differ from a valid token.
            var key = new SigningCredentials(new SymmetricSecurityKey(Encoding.UTF8.GetBytes(Jwt.sct)), SecurityAlgorithms.HmacSha256);
            // Each token's not-before time is one day before its expiry.
            string Make(string audience, DateTime expires) => new JwtSecurityTokenHandler().WriteToken(
                new JwtSecurityToken("valnelin.com", audience, new[] { new Claim(ClaimTypes.UserData, "u") }, expires.AddDays(-1), expires, key));
            // Expired an hour ago: refused.
            Assert.Null(Jwt.ValidateJwtToken(Make("PririRex", DateTime.UtcNow.AddHours(-1)), Jwt.sct));
            // Expired ten minutes ago yet accepted. Together with the line above, this shows a
            // clock-skew allowance of at least ten minutes but under an hour.
            Assert.NotNull(Jwt.ValidateJwtToken(Make("PririRex", DateTime.UtcNow.AddMinutes(-10)), Jwt.sct));
            // Valid times with another audience are refused, so the audience is checked.
            Assert.Null(Jwt.ValidateJwtToken(Make("Other", DateTime.UtcNow.AddHours(1)), Jwt.sct));
        }

        [Fact]
        public void PemTokensAreCheckedWithTheRsaKey()
        {
            // Only the public part of this 2048-bit key is exported into the PEM the validator
            // receives.
            using (var rsa = new RSACryptoServiceProvider(2048))
            {
                // Wraps the DER public key in base64 between PEM armour lines.
                string pem = "-----BEGIN PUBLIC KEY-----\n" + Convert.ToBase64String(SubjectPublicKeyInfo(rsa.ExportParameters(false))) + "\n-----END PUBLIC KEY-----";
                var creds = new SigningCredentials(new RsaSecurityKey(rsa), SecurityAlgorithms.RsaSha256);
                // Signs with the private key under RS256; this token uses a different audience
                // from the HMAC tokens above.
                string token = new JwtSecurityTokenHandler().WriteToken(new JwtSecurityToken("valnelin.com", "IntelliGuard",
                    new[] { new Claim(ClaimTypes.UserData, "rsa-user") }, DateTime.UtcNow, DateTime.UtcNow.AddHours(1), creds));
                Assert.Equal("rsa-user", Jwt.ValidateJwtPemToken(token, pem).FindFirst(ClaimTypes.UserData).Value);
                using (var other = new RSACryptoServiceProvider(2048))
                {
                    string otherPem = "-----BEGIN PUBLIC KEY-----\n" + Convert.ToBase64String(SubjectPublicKeyInfo(other.ExportParameters(false))) + "\n-----END PUBLIC KEY-----";
                    // A PEM for a different key pair makes validation return null.
                    Assert.Null(Jwt.ValidateJwtPemToken(token, otherPem));
                }
            }
        }

        // DER SubjectPublicKeyInfo for an RSA key, the X.509 "PUBLIC KEY" PEM body.
        static byte[] SubjectPublicKeyInfo(RSAParameters p)
        {
            // Encodes one DER element: the tag, then the length, then the body. Lengths below 128
            // use a single byte; longer ones use the long form with one (0x81) or two (0x82)
            // length bytes. For example, a 257-byte body gets 0x82 0x01 0x01.
            byte[] Der(byte tag, byte[] body)
            {
                var len = body.Length < 128 ? new[] { (byte)body.Length }
                    : body.Length < 256 ? new byte[] { 0x81, (byte)body.Length } : new byte[] { 0x82, (byte)(body.Length >> 8), (byte)body.Length };
                return new[] { tag }.Concat(len).Concat(body).ToArray();
            }
            // DER integers are signed, so a value whose first byte is 0x80 or more gets a leading
            // zero to stay positive.
            byte[] Int(byte[] v) => Der(0x02, v[0] >= 0x80 ? new byte[] { 0 }.Concat(v).ToArray() : v);
            // SEQUENCE holding the modulus followed by the exponent.
            byte[] rsaKey = Der(0x30, Int(p.Modulus).Concat(Int(p.Exponent)).ToArray());
            byte[] algorithm = { 0x30, 0x0d, 0x06, 0x09, 0x2a, 0x86, 0x48, 0x86, 0xf7, 0x0d, 0x01, 0x01, 0x01, 0x05, 0x00 };
            // Outer SEQUENCE of the fixed algorithm bytes and a BIT STRING (tag 0x03). The BIT
            // STRING's first byte, zero, counts the unused bits before the key bytes.
            return Der(0x30, algorithm.Concat(Der(0x03, new byte[] { 0 }.Concat(rsaKey).ToArray())).ToArray());
        }

        [Fact]
        public async Task NetworkTimeComesFromNtpOrIsNull()
        {
            // With no server running and the cache cleared, the lookup must return null instead of
            // a cached or local time.
            Ntp.Stop();
            Ntp.ExpireCache();
            Assert.Null(await Jwt.GetNetworkUnixTimestampAsync());
            // Starts the server 120 seconds ahead of the local clock.
            Ntp.Start(120);
            try
            {
                long? time = await Jwt.GetNetworkUnixTimestampAsync();
                // Accepts a difference from 115 to 125 seconds, that is the offset within five
                // seconds.
                Assert.InRange(time.Value - DateTimeOffset.UtcNow.ToUnixTimeSeconds(), 115, 125);
            }
            finally { Ntp.Stop(); }
        }

        [Fact]
        public void SecretsRoundTripPerEntropyAndHashesVerify()
        {
            // Every EntropyOption value must round-trip and must produce text different from the
            // input.
            foreach (PasswordSecurity.EntropyOption option in Enum.GetValues(typeof(PasswordSecurity.EntropyOption)))
            {
                string encrypted = PasswordSecurity.EncryptPassword("s3cret!", option);
                Assert.NotEqual("s3cret!", encrypted);
                Assert.Equal("s3cret!", PasswordSecurity.DecryptPassword(encrypted, option));
            }
            string login = PasswordSecurity.EncryptPassword("s3cret!", PasswordSecurity.EntropyOption.LoginEntropy);
            // Text encrypted with login entropy must not decrypt to the secret under the
            // JSON-structure option. Null is mapped to empty so either form of refusal passes.
            Assert.NotEqual("s3cret!", PasswordSecurity.DecryptPassword(login, PasswordSecurity.EntropyOption.ForJSONStructure) ?? "");

            // Another account (another home, so other DPAPI user keys) reads the JSON structure, not a user's secret.
            string other = Path.Combine(PanelStub.Temp, "otheraccount");
            // Runs DecryptPassword in a new csharp process with HOME and XDG_CONFIG_HOME moved to
            // the other folder. The script prints "refused" when the call returns null.
            string DecryptElsewhere(string encrypted, string option) => PanelStub.CSharp(
                $"System.Console.Write(MibeNix.CipherLib.PasswordSecurity.DecryptPassword(\"{encrypted}\", MibeNix.CipherLib.PasswordSecurity.EntropyOption.{option}) ?? \"refused\");",
                $"-r:{PanelStub.BuildDir}PririRex.CommonLib.dll", ("HOME", other), ("XDG_CONFIG_HOME", other + "/.config"));
            // Login-entropy text cannot be read from the other profile.
            Assert.Equal("refused", DecryptElsewhere(login, "LoginEntropy"));
            // JSON-structure text made here can be read from the other profile.
            Assert.Equal("s3cret!", DecryptElsewhere(PasswordSecurity.EncryptPassword("s3cret!", PasswordSecurity.EntropyOption.ForJSONStructure), "ForJSONStructure"));

            // A hash verifies only against the password it was made from.
            string hashed = PasswordSecurity.HashPassword("s3cret!");
            Assert.True(PasswordSecurity.VerifyHash("s3cret!", hashed));
            Assert.False(PasswordSecurity.VerifyHash("wrong", hashed));
        }

        [Fact]
        public void EnvironmentDefaultsToProduction()
        {
            // In this test setup checkEnvironment returns 0, the active URL and API key equal the
            // production values, and isTesting is false.
            Assert.Equal(0, CheckEnv.checkEnvironment());
            Assert.Equal(Env.ProdAPIUrl, Env.ActiveAPIUrl);
            Assert.Equal(Env.nonExposedProdApiKey, Env.ActiveApiKey);
            Assert.False(CheckEnv.isTesting());
        }

        [Fact]
        public void RegistryKeysAndValuesAreManaged()
        {
            // A unique key under HKCU, so runs do not see each other's values.
            string path = @"SOFTWARE\PririRexTests\" + Guid.NewGuid().ToString("N");
            Assert.False(Regfunctions.IsKeyExisting(RegistryHive.CurrentUser, path));
            Assert.True(Regfunctions.createKey(RegistryHive.CurrentUser, path));
            Assert.True(Regfunctions.AddRegistryValue(RegistryHive.CurrentUser, path, "Name", "value"));
            Assert.True(Regfunctions.IsValueExisting(RegistryHive.CurrentUser, path, "Name"));
            Assert.Equal("value", Regfunctions.GetRegistryValue(RegistryHive.CurrentUser, path, "Name"));
            // GetRegValuesFromKey reports each value as name||data||hive||key path||view.
            Assert.Equal(new[] { $"Name||value||HKCU||{path}||Registry64" }, Regfunctions.GetRegValuesFromKey("HKCU", path, RegistryView.Registry64));
            Assert.True(Regfunctions.DeleteRegistryValue(RegistryHive.CurrentUser, path, "Name"));
            Assert.False(Regfunctions.IsValueExisting(RegistryHive.CurrentUser, path, "Name"));
        }

        [Fact]
        public async Task PipeClientSpeaksTheLineProtocol()
        {
            // A unique pipe name, so no other server can answer this client.
            string name = "PririRexTest" + Guid.NewGuid().ToString("N");
            string received = null;
            // A server that accepts a single connection, reads one line and answers with that line
            // prefixed by reply:, keeping what the client sent in received.
            var server = Task.Run(() =>
            {
                using (var pipe = new NamedPipeServerStream(name, PipeDirection.InOut, 1, PipeTransmissionMode.Byte))
                {
                    pipe.WaitForConnection();
                    var reader = new StreamReader(pipe);
                    received = reader.ReadLine();
                    // AutoFlush pushes the reply out before the using block disposes the pipe.
                    new StreamWriter(pipe) { AutoFlush = true }.WriteLine("reply:" + received);
                }
            });
            // The client sends runfunction=, the name, a colon and the arguments joined by :: as
            // one line, and returns the reply line.
            string answer = await PipeClient.SendFunctionToPipe("Echo", new[] { "a", "b" }, name);
            // Awaiting the server ensures received is set before it is checked.
            await server;
            Assert.Equal("runfunction=Echo:a::b", received);
            Assert.Equal("reply:runfunction=Echo:a::b", answer);
            // With no server under that name and the given limit of 50, the client returns
            // pipe_closed instead of throwing.
            Assert.Equal("pipe_closed", await PipeClient.SendMessageToPipe("ping", "NoSuchPipe" + name, 50));
        }

        [Fact]
        public void FunctionInvokerCallsRegisteredMethods()
        {
            // Registers every PipeCallable method of Callable.
            FunctionInvoker.RegisterType(typeof(Callable));
            // The lowercase name echo reaches Echo, which was registered without an explicit name.
            // Each result is a status and text pair.
            Assert.Equal(("ok", "hi"), FunctionInvoker.Invoke("echo", new[] { "hi" }));
            // String arguments are converted to int, and the int result back to text.
            Assert.Equal(("ok", "5"), FunctionInvoker.Invoke("add", new[] { "2", "3" }));
            Assert.Equal("unknown_function", FunctionInvoker.Invoke("Add2", new string[0]).status);
            // A wrong argument count gives parameter_mismatch along with the expected and received
            // counts.
            Assert.Equal(("parameter_mismatch", "expected 2, received 1"), FunctionInvoker.Invoke("add", new[] { "2" }));
            // A throwing method yields error with the exception's message. A null argument array
            // is accepted for a method with no parameters.
            Assert.Equal(("error", "broken"), FunctionInvoker.Invoke("Fail", null));
            // An argument that cannot be converted to int also ends as error.
            Assert.Equal("error", FunctionInvoker.Invoke("add", new[] { "x", "3" }).status);
        }

        [Fact]
        public async Task PowerShellRunsScriptsAndCommandsWithinTheirTime()
        {
            string script = Path.Combine(PanelStub.Temp, "test.ps1");
            // A script whose only output is sum=5.
            File.WriteAllText(script, "Write-Output ('sum=' + (2 + 3))");
            var result = await PowerShellHelper.RunPowerShellScriptAsync(script);
            // If the run fails, the result's error text becomes the assertion message.
            Assert.True(result.Success, result.Error);
            Assert.Equal("sum=5", result.Output.Trim());

            // Quotes stay inside the command.
            Assert.Equal("one line", (await PowerShellHelper.RunPowerShellCommandAsync("Write-Output \"one line\"")).Output.Trim());

            // A nonzero exit code is passed through and marks the result as unsuccessful.
            var failed = await PowerShellHelper.RunPowerShellCommandAsync("exit 3");
            Assert.Equal(3, failed.ExitCode);
            Assert.False(failed.Success);

            // Passes 2 as the limit, the third argument; the 20-second sleep must end in
            // OperationCanceledException.
            await Assert.ThrowsAnyAsync<OperationCanceledException>(() => PowerShellHelper.RunPowerShellCommandAsync("Start-Sleep 20", default, 2));
        }

        [Fact]
        public void DarkWebWatchlistKeepsTenDistinctEntries()
        {
            // Starts without a watchlist file, so the first removal reports nofile.
            Directory.CreateDirectory(PririRexData.ASDataFolder);
            File.Delete(Path.Combine(PririRexData.ASDataFolder, "dwps.json"));
            Assert.Equal("nofile", DarkWebScannerHelper.removeProactiveDw(1).result);
            // Ten entries fill the list, and the eleventh is refused with max.
            for (int i = 0; i < 10; i++)
                Assert.Equal("added", DarkWebScannerHelper.addProactiveDw($"user{i}@example.com", "email").result);
            Assert.Equal("max", DarkWebScannerHelper.addProactiveDw("more@example.com", "email").result);

            Assert.Equal("removed", DarkWebScannerHelper.removeProactiveDw(4).result);
            Assert.Equal("exists", DarkWebScannerHelper.addProactiveDw("USER1@example.com", "email").result);
            // The removed id 4 reports noentry, while id 5 still exists but has no breach data and
            // reports null.
            Assert.Equal("noentry", DarkWebScannerHelper.getBreachInfo(4).result);
            Assert.Equal("null", DarkWebScannerHelper.getBreachInfo(5).result);
            // With one slot freed, adding succeeds again.
            Assert.Equal("added", DarkWebScannerHelper.addProactiveDw("new@example.com", "email").result);
            // populateDwSubs returns JSON text that must contain an entry with id 11.
            Assert.Contains("\"id\": 11", DarkWebScannerHelper.populateDwSubs());
        }

        [Fact]
        public void LogKeepsLevelsUpToTheConfiguredOneAndRotates()
        {
            // A unique marker ties the assertions to lines from this run, since the log file
            // persists across runs.
            string marker = Guid.NewGuid().ToString("N");
            LogFunctions.Log(LogFunctions.LogType.WARNING, "warning " + marker);
            // The level can also be passed as a string.
            LogFunctions.Log("INFO", "info " + marker);
            LogFunctions.Log(LogFunctions.LogType.DEBUG, "debug " + marker);
            LogFunctions.DeviceIDIssuesLog("device " + marker);
            string log = File.ReadAllText(PririRexData.IGErrorLogFile);
            Assert.Contains("[WARNING] warning " + marker, log);
            Assert.Contains("[INFO] info " + marker, log);
            // DEBUG lies above the configured level, so it is dropped while WARNING and INFO are
            // kept.
            Assert.DoesNotContain("debug " + marker, log);
            Assert.Contains("device " + marker, File.ReadAllText(PririRexData.ASDeviceIDErrorLogFile));

            // Pushes the log just past 10 MiB, so the next write rotates it.
            File.AppendAllText(PririRexData.IGErrorLogFile, new string('x', 10 * 1024 * 1024 + 1));
            LogFunctions.Log("ERROR", "after " + marker);
            // The fresh log ends with the new entry, and the old content moved to .0 keeps its
            // size of over 10 MiB.
            Assert.EndsWith("[ERROR] after " + marker, File.ReadAllText(PririRexData.IGErrorLogFile).TrimEnd());
            Assert.True(new FileInfo(PririRexData.IGErrorLogFile + ".0").Length > 10 * 1024 * 1024);
        }

        [Fact]
        public void LogWithoutItsConfigKeepsErrorsAndSurvivesAFailedRotation()
        {
            // A library copy without its .config, logging to a full log whose rotation fails (a folder holds the backup's name).
            string dir = Path.Combine(PanelStub.Temp, "logcase");
            if (Directory.Exists(dir)) Directory.Delete(dir, true);
            // A directory named like the first backup makes moving the full log aside fail.
            Directory.CreateDirectory(Path.Combine(dir, "Pririrex.log.0"));
            File.Copy(Path.Combine(PanelStub.BuildDir, "PririRex.CommonLib.dll"), Path.Combine(dir, "PririRex.CommonLib.dll"));
            // A log one byte over 10 MiB triggers rotation on the next write.
            using (var log = File.Create(Path.Combine(dir, "Pririrex.log"))) log.SetLength(10 * 1024 * 1024 + 1);
            try
            {
                // Loads the copied library from dir. TMPDIR sends the log into dir, and MONO_PATH
                // lets the copy find its dependencies in the build folder.
                string output = PanelStub.CSharp("MibeNix.LogManager.LogFunctions.Log(\"ERROR\", \"kept\"); System.Console.Write(\"done\");",
                    $"-r:{dir}/PririRex.CommonLib.dll", ("TMPDIR", dir), ("MONO_PATH", PanelStub.BuildDir));
                // The failed rotation is reported on standard output and the script still prints
                // done, so the failure does not reach the caller.
                Assert.Contains("Could not rotate error log", output);
                Assert.EndsWith("done", output);
                // The entry is appended to the log that could not be rotated.
                Assert.EndsWith("[ERROR] kept", File.ReadAllText(Path.Combine(dir, "Pririrex.log")).TrimEnd());
            }
            finally { Directory.Delete(dir, true); }
        }
    }
}
