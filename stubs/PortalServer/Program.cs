// STAND-IN for the MibeNix portal API (https://ast.prod-portal.example/api/v1/, mapped to
// 127.0.0.1 by the scripts), which is not part of this repository. HTTPS with the certificate
// the scripts make (a PKCS#12 file given as the first argument) on port 443 of this machine, and the
// web UI (https://ast.prod-portal.example:88/) on port 88: a plain page, whose request headers it
// keeps (GET /_portal/webui answers the last ones and how many pages were asked for). It checks the
// apikey, e-mails (keeps) a fresh code per identifier, confirms codes, keeps passwords, protection
// state and alerts, and stamps every reply with the current time.
// It is also the HTTPS end of the web panel stand-in (panel-backup.example, panel-testing.example,
// download.example, whose names the certificate holds too): their requests go on to it on port 80.
// Test side: GET /_portal/code?identifier=… (the mail), GET /_portal/alerts, GET /_portal/device?id=…,
// POST /_portal/set with {"mode": "stale"|"null"|""} to answer with an old stamp or a null payload.
// Usage: mono PortalServer.exe <cert.pfx>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

static class Program
{
    const string ApiKey = "YOUR_PROD_API_KEY";
    static readonly Dictionary<string, string> Codes = new Dictionary<string, string>();
    static readonly Dictionary<string, string> Passwords = new Dictionary<string, string>();
    static readonly Dictionary<string, bool> Protection = new Dictionary<string, bool>();
    static readonly JArray Alerts = new JArray();
    static readonly Random Rng = new Random();
    static string mode = "";
    static JObject webUiHeaders = new JObject();
    static int webUiPages;

    static void Main(string[] args)
    {
        var cert = new X509Certificate2(args[0], "");
        foreach (int port in new[] { 443, 88 })
        {
            var listener = new TcpListener(IPAddress.Any, port);   // also the DNS namespace reaches it
            listener.Start();
            Console.WriteLine("PortalServer listening on " + listener.LocalEndpoint);
            Task.Run(() => { while (true) { var client = listener.AcceptTcpClient(); Task.Run(() => Serve(client, cert)); } });
        }
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
    }

    static void Serve(TcpClient client, X509Certificate2 cert)
    {
        using (client)
        using (var ssl = new SslStream(client.GetStream()))
        {
            try
            {
                ssl.AuthenticateAsServer(cert);
                var reader = new StreamReader(ssl, Encoding.UTF8);
                string[] requestLine = reader.ReadLine().Split(' ');
                int length = 0;
                string line;
                var headers = new JObject();
                while (!string.IsNullOrEmpty(line = reader.ReadLine()))
                {
                    headers[line.Split(':')[0]] = line.Substring(line.IndexOf(':') + 1).Trim();
                    if (line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase)) length = int.Parse(line.Substring(15).Trim());
                }
                var body = new char[length];
                for (int read = 0; read < length;) read += reader.Read(body, read, length - read);
                string path = requestLine[1];
                if (Array.IndexOf(PanelHosts, ((string)headers["Host"] ?? "").Split(':')[0]) >= 0)
                {
                    Relay(ssl, requestLine[0], path, (string)headers["Content-Type"], new string(body));
                    return;
                }
                int status = 200;
                string reply;
                string type = "application/json";
                if (((IPEndPoint)client.Client.LocalEndPoint).Port == 88)
                {
                    lock (Codes) { webUiHeaders = headers; webUiPages++; }
                    reply = "<html><head><title>PririRex</title></head><body>PririRex web UI (portal stand-in)</body></html>";
                    type = "text/html";
                }
                else lock (Codes) reply = Handle(requestLine[0], path, new string(body), ref status);
                Console.WriteLine($"{requestLine[0]} {path} {new string(body)} -> {reply}");
                byte[] bytes = Encoding.UTF8.GetBytes(reply);
                byte[] head = Encoding.ASCII.GetBytes($"HTTP/1.1 {status} OK\r\nContent-Type: {type}\r\nContent-Length: {bytes.Length}\r\nConnection: close\r\n\r\n");
                ssl.Write(head);
                ssl.Write(bytes);
                ssl.Flush();
            }
            catch (Exception ex) { Console.WriteLine("connection failed: " + ex.Message); }
        }
    }

    static readonly string[] PanelHosts = { "panel-backup.example", "panel-testing.example", "download.example" };

    // Passes a web panel request on to the panel stand-in, marked as having come over HTTPS, and its
    // answer (status and bytes) back.
    static void Relay(Stream ssl, string method, string path, string contentType, string body)
    {
        var request = (HttpWebRequest)WebRequest.Create("http://127.0.0.1" + path);
        request.Method = method;
        request.Headers["X-Forwarded-Proto"] = "https";
        if (body.Length > 0)
        {
            request.ContentType = contentType;
            byte[] data = Encoding.UTF8.GetBytes(body);
            using (var stream = request.GetRequestStream()) stream.Write(data, 0, data.Length);
        }
        HttpWebResponse response;
        try { response = (HttpWebResponse)request.GetResponse(); }
        catch (WebException ex) when (ex.Response != null) { response = (HttpWebResponse)ex.Response; }
        using (response)
        using (var content = new MemoryStream())
        {
            response.GetResponseStream().CopyTo(content);
            Console.WriteLine($"{method} {path} {body} -> panel {(int)response.StatusCode}");
            byte[] head = Encoding.ASCII.GetBytes($"HTTP/1.1 {(int)response.StatusCode} {response.StatusDescription}\r\nContent-Type: {response.ContentType}\r\nContent-Length: {content.Length}\r\nConnection: close\r\n\r\n");
            ssl.Write(head, 0, head.Length);
            content.WriteTo(ssl);
            ssl.Flush();
        }
    }

    static string Reply(string status, string message, int code = 200, JToken extra = null)
    {
        if (mode == "null") return "null";
        var reply = new JObject
        {
            ["status"] = status, ["message"] = message, ["code"] = code,
            ["timestamp"] = DateTimeOffset.UtcNow.ToUnixTimeSeconds() - (mode == "stale" ? 120 : 0)
        };
        if (extra != null) foreach (var p in ((JObject)extra).Properties()) reply[p.Name] = p.Value;
        return reply.ToString();
    }

    static string Handle(string method, string path, string body, ref int status)
    {
        var query = path.Contains("?") ? path.Substring(path.IndexOf('?') + 1).Split('&').Select(p => p.Split('=')).ToDictionary(p => p[0], p => Uri.UnescapeDataString(p[1])) : new Dictionary<string, string>();
        path = path.Split('?')[0];
        switch (path)
        {
            case "/_portal/code": return Codes.TryGetValue(query["identifier"], out string c) ? c : "";
            case "/_portal/alerts": return Alerts.ToString();
            case "/_portal/device": return new JObject { ["protection"] = Protection.TryGetValue(query["id"], out bool on) ? on : true }.ToString();
            case "/_portal/webui": return new JObject { ["pages"] = webUiPages, ["headers"] = webUiHeaders }.ToString();
            case "/_portal/set": mode = (string)JObject.Parse(body)["mode"] ?? ""; return "{}";
        }
        if (!path.StartsWith("/api/v1/")) { status = 404; return "{}"; }
        var request = JObject.Parse(body);
        if ((string)request["apikey"] != ApiKey) return Reply("error", "Invalid API key", 403);
        var identifier = request["identifier"];
        string id = identifier is JObject o ? (string)o["username"] : (string)identifier;
        string code = (string)request["code"] ?? (string)(identifier as JObject)?["code"];

        switch (path.Substring(8))
        {
            case "users/confirmation/resend":
            case "users/passwords/reset":
            case "devices/verify":
            case "devices/code":
                Codes[id] = Rng.Next(100000, 999999).ToString();
                return Reply("success", "Code sent");
            case "users/confirm":
            case "devices/verify/confirm":
            case "devices/code/confirm":
            case "users/passwords/check_token":
                return Confirm(id, code, false) ?? Reply("success", "OK");
            case "users/passwords/reset/confirm":
                string failed = Confirm(id, code, true);
                if (failed != null) return failed;
                Passwords[id] = (string)identifier["hash"];
                return Reply("success", "Password changed");
            case "devices/protection":
                bool protection = (bool)request["protection"];
                if (!protection && (failed = Confirm(id, code, true)) != null) return failed;
                Protection[(string)request["device_id"]] = protection;
                return Reply("success", protection ? "Protection enabled" : "Protection disabled");
            case "users/login":
                if (Passwords.TryGetValue(id, out string hash) && hash != (string)request["password"])
                    return Reply("error", "Invalid credentials", 401);
                var licence = new JObject { ["type"] = "premium", ["license_key"] = "LK-" + id, ["expiry_date"] = DateTime.UtcNow.AddYears(1).ToString("yyyy-MM-dd") };
                return Reply("success", "Logged in", 200, new JObject
                {
                    ["user"] = new JObject { ["email"] = id, ["name"] = id.Split('@')[0], ["country"] = "DK", ["current_license"] = licence, ["licenses"] = new JArray(licence) }
                });
            case "alerts":
                Alerts.Add(request);
                return Reply("success", "Alert recorded");
        }
        status = 404;
        return Reply("error", "Unknown endpoint", 404);
    }

    // Null when the code is the one mailed to the identifier (or, for an identifier that was mailed
    // none, such as the device a reset is confirmed from, a code mailed to anyone); the code is used
    // up when asked to.
    static string Confirm(string id, string code, bool consume)
    {
        string owner = Codes.Where(c => c.Value == code && (c.Key == id || !Codes.ContainsKey(id ?? ""))).Select(c => c.Key).FirstOrDefault();
        if (code == null || owner == null) return Reply("error", "Incorrect code", 404);
        if (consume) Codes.Remove(owner);
        return null;
    }
}
