/*
 * Starts the DNS blocker inside the pririrex-dns network namespace and asks it over UDP at
 * 10.53.0.2. Its answers are compared with those of the upstream server at 10.53.0.1. The
 * constructor builds the blocklist with RulesWriter.exe from a JSON of malware patterns and writes
 * two custom rules. Dispose kills the server and deletes those rule files. Each test must call
 * Start after any file changes, since Start launches the server and waits for its start line.
 * Query builds raw packets, Ask sends them, and Address reads the answer's last four bytes.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using MibeNix.DataLib;
using Newtonsoft.Json.Linq;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>019 pririrex.dns.exe in its network namespace (made by run.sh), asked over UDP.</summary>
    public class DnsServerTests : IDisposable
    {
        static readonly IPEndPoint Server = new IPEndPoint(IPAddress.Parse("10.53.0.2"), 53);
        static readonly IPEndPoint Upstream = new IPEndPoint(IPAddress.Parse("10.53.0.1"), 53);
        readonly List<string> output = new List<string>();
        Process server;

        public DnsServerTests()
        {
            Directory.CreateDirectory(PririRexData.ASCommonDataFolder);
            // One pattern for each rule form that the blocking test checks against matching and
            // neighbouring names.
            File.WriteAllText(Path.Combine(PanelStub.Temp, "rules.json"),
                "{\"malware\":[\"bad.example\",\"*.ads.example\",\"*track\",\"a*b.example\",\"casino.*\",\"#.block.example\",\"www.tag*.love\"]}");
            PanelStub.Run("RulesWriter.exe", "\"" + Path.Combine(PanelStub.Temp, "rules.json") + "\"");
            // Status 1 enables a custom rule and 0 disables it, as the blocking test shows with
            // custom-on and custom-off.
            File.WriteAllText(Path.Combine(PririRexData.ASCommonDataFolder, "crules.json"),
                "[{\"Type\":\"dns\",\"Status\":1,\"Value\":\"custom-on.example\"},{\"Type\":\"dns\",\"Status\":0,\"Value\":\"custom-off.example\"}]");
        }

        void Start()
        {
            // In a terminal (script), as its user runs it: Mono handles Ctrl+C only there.
            server = Process.Start(new ProcessStartInfo("ip", $"netns exec pririrex-dns script -qfc \"mono '{Path.Combine(PanelStub.BuildDir, "pririrex.dns.exe")}'\" /dev/null")
            { UseShellExecute = false, RedirectStandardOutput = true });
            // Output lines arrive on another thread, so the list is locked here and in Seen.
            server.OutputDataReceived += (s, e) => { lock (output) if (e.Data != null) output.Add(e.Data); };
            server.BeginOutputReadLine();
            Assert.True(PanelStub.WaitFor(() => Seen("DNS Blocker Server started")), "server did not start");
        }

        bool Seen(string text) { lock (output) return output.Any(l => l.Contains(text)); }

        public void Dispose()
        {
            // The process held here is ip, so the server is killed by matching its command line
            // instead.
            Process.Start("pkill", "-f pririrex.dns.exe").WaitForExit();
            server?.WaitForExit();
            // bds.dat is the main rules file; the blocklist test deletes it to get the "main rules
            // file not found" path.
            foreach (string file in new[] { "crules.json", "bds.dat" }) File.Delete(Path.Combine(PririRexData.ASCommonDataFolder, file));
        }

        static byte[] Query(string name, ushort type = 1)
        {
            // Header: id 0x1234, flags 0x0100 with only recursion desired set, and a question
            // count of one.
            var q = new List<byte> { 0x12, 0x34, 0x01, 0x00, 0, 1, 0, 0, 0, 0, 0, 0 };
            // Each label is written as a length byte followed by its ASCII text; bad.example
            // becomes 3 "bad" 7 "example".
            foreach (string label in name.Split('.')) { q.Add((byte)label.Length); q.AddRange(Encoding.ASCII.GetBytes(label)); }
            // Then the root's zero byte, the two-byte type (1 for A, 28 for AAAA) and class 1 for
            // IN.
            q.AddRange(new byte[] { 0, (byte)(type >> 8), (byte)type, 0, 1 });
            return q.ToArray();
        }

        static byte[] Ask(IPEndPoint to, byte[] query)
        {
            using (var udp = new UdpClient())
            {
                // The five-second timeout makes a missing reply throw instead of hanging the test.
                udp.Client.ReceiveTimeout = 5000;
                udp.Send(query, query.Length, to);
                var from = new IPEndPoint(IPAddress.Any, 0);
                return udp.Receive(ref from);
            }
        }

        /// <summary>The A record's address of an answer, or null when it has none.</summary>
        static string Address(byte[] answer) =>
            answer[7] == 0 ? null : new IPAddress(answer.Skip(answer.Length - 4).ToArray()).ToString();

        [Fact]
        public void EachRuleFormBlocksItsNamesAndNotTheirNeighbours()
        {
            Start();
            foreach (string name in new[] { "bad.example", "x.ads.example", "webtrack", "a1b.example", "casino.com", "www.block.example", "www.tagxyz.love", "custom-on.example" })
                Assert.True(Address(Ask(Server, Query(name))) == "127.0.0.1", name + " was not blocked");
            foreach (string name in new[] { "free.example", "ads.example.org", "trackme", "ab.example.org", "mycasino.com", "www.tag.lovely", "tagxyz.love", "custom-off.example" })
                Assert.True(Address(Ask(Server, Query(name))) != "127.0.0.1", name + " was blocked");
        }

        [Fact]
        public void OtherNamesAreForwardedAndRelayedUnchanged()
        {
            Start();
            // Both queries carry the same id, so the forwarded reply must equal the upstream's
            // byte for byte.
            Assert.Equal(Ask(Upstream, Query("free.example")), Ask(Server, Query("free.example")));
            Assert.Equal(Ask(Upstream, Query("nothing.example")), Ask(Server, Query("nothing.example")));
        }

        [Fact]
        public void BlockedNonAQueryGetsAnEmptyWellFormedAnswer()
        {
            Start();
            byte[] query = Query("bad.example", 28);
            byte[] answer = Ask(Server, query);
            // For type 28 the reply echoes the question with ANCOUNT zero and the response bit
            // set, so its length equals the query's.
            Assert.Equal(0, answer[6] << 8 | answer[7]);
            Assert.Equal(query.Length, answer.Length);
            Assert.Equal(0x80, answer[2] & 0x80);
        }

        [Fact]
        public void BlocksAreLoggedAndAlertedOncePerMinute()
        {
            Start();
            // A fresh random name keeps alerts left by earlier runs out of the count.
            string domain = Guid.NewGuid().ToString("N").Substring(0, 8) + ".ads.example";
            Ask(Server, Query(domain));
            Ask(Server, Query(domain));
            Assert.True(PanelStub.WaitFor(() => Seen("BLOCKED: " + domain)));
            List<JToken> Alerts() => JArray.Parse(SessionManagerTests.PortalGet("_portal/alerts"))
                .Where(a => (string)a["domain"] == domain).ToList();
            PanelStub.WaitFor(() => Alerts().Count > 0);
            // After the first alert shows, a further second gives a duplicate time to arrive, so
            // Assert.Single checks that two queries alerted once.
            System.Threading.Thread.Sleep(1000);
            var alerts = Alerts();
            Assert.Single(alerts);
            Assert.Equal(("dns", "malware"), ((string)alerts[0]["type"], (string)alerts[0]["category"]));
        }

        [Fact]
        public void WithoutTheBlocklistCustomRulesStillLoad()
        {
            File.Delete(Path.Combine(PririRexData.ASCommonDataFolder, "bds.dat"));
            Start();
            Assert.True(Seen("main rules file not found"));
            Assert.Equal("127.0.0.1", Address(Ask(Server, Query("custom-on.example"))));
            // free.example is still forwarded, and this address is the upstream's answer for it.
            Assert.Equal("10.9.9.9", Address(Ask(Server, Query("free.example"))));
            Assert.NotEqual("127.0.0.1", Address(Ask(Server, Query("bad.example"))));
        }

        [Fact]
        public void InterruptPrintsTheStatistics()
        {
            Start();
            Ask(Server, Query("bad.example"));
            // SIGINT goes only to the mono process, matched by the start of its command line, so
            // the server handles it as Ctrl+C.
            Process.Start("pkill", "-INT -f \"^mono .*pririrex.dns.exe\"").WaitForExit();
            Assert.True(server.WaitForExit(10000));
            server.WaitForExit();   // and its output is read to the end
            Assert.True(Seen("Shutting down server..."));
            Assert.True(Seen("Total: 1 | Blocked: 1 (100.0%)"));
            Assert.True(Seen("  bad.example: 1 attempts"));
        }
    }
}
