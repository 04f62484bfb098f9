// STAND-IN for the ValneLin web panel API (panel-backup.example, panel-testing.example and
// download.example), which is not part of this repository. It answers the routes that the
// 005 library calls, keeps devices, codes and alerts in memory, and checks the api_key.
// Usage: mono PanelServer.exe [prefix]   (default http://+:80/)
// Run-time settings (the version it announces, the MSI file it serves, P9 account tags) are given
// through /_panel/set; /_panel/outbox shows the code it e-mailed a device, /_panel/whitelist
// stands for an agent whitelisting an application, and /_panel/quit ends it.
// The API and the download are answered over HTTPS only: the portal stand-in ends the TLS of the
// panel's host names and passes their requests on here (X-Forwarded-Proto: https).
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using Newtonsoft.Json.Linq;

namespace PanelServer
{
    class Device
    {
        public string Id, Name, Version, Geo, Email, Code, CreatedAt = Now();
        public bool Active = true;
        public JArray Attempts = new JArray(), Events = new JArray(), Whitelist = new JArray();
        public static string Now() => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
        public void Event(string type) => Events.Add(new JObject { ["created_at"] = Now(), ["type"] = type });
    }

    static class Program
    {
        static readonly string[] ApiKeys = { "YOUR_API_KEY", "YOUR_TEST_API_KEY" };
        static readonly Dictionary<string, Device> Devices = new Dictionary<string, Device>();
        static readonly NameValueCollection Settings = new NameValueCollection();
        static readonly Random Rng = new Random();

        static void Main(string[] args)
        {
            var listener = new HttpListener();
            listener.Prefixes.Add(args.Length > 0 ? args[0] : "http://+:80/");
            listener.Start();
            Console.WriteLine("PanelServer listening on " + string.Join(" ", listener.Prefixes));
            while (true)
            {
                var ctx = listener.GetContext();
                try { Handle(ctx); }
                catch (Exception ex) { Reply(ctx, 500, ex.Message); }
            }
        }

        static void Reply(HttpListenerContext ctx, int status, string body)
        {
            Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url.PathAndQuery} -> {status} {body}");
            var bytes = Encoding.UTF8.GetBytes(body);
            ctx.Response.StatusCode = status;
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        static JObject Info(Device d) => new JObject
        {
            ["device_id"] = d.Id, ["device_name"] = d.Name, ["email"] = d.Email, ["version"] = d.Version,
            ["geo"] = d.Geo, ["active"] = d.Active, ["created_at"] = d.CreatedAt,
            ["process_watcher"] = Settings["process_watcher"] == "true", ["process_timer"] = Settings["process_timer"] ?? "",
            ["blocked_attempts"] = d.Attempts, ["events"] = d.Events, ["whitelisted_apps"] = d.Whitelist,
        };

        static void Handle(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            string body = new StreamReader(req.InputStream, Encoding.UTF8).ReadToEnd();
            var form = HttpUtility.ParseQueryString(body);
            var query = HttpUtility.ParseQueryString(req.Url.Query);
            string key = form["api_key"] ?? query["api_key"];
            string[] parts = req.Url.AbsolutePath.Trim('/').Split('/');
            string path = string.Join("/", parts);

            if (path == "_panel/quit")
            {
                Reply(ctx, 200, "{}");
                Environment.Exit(0);
            }
            if (!path.StartsWith("_panel/") && req.Headers["X-Forwarded-Proto"] != "https")
            {
                Reply(ctx, 403, "HTTPS required");
                return;
            }
            if (path == "_panel/set")
            {
                foreach (string k in form) Settings[k] = form[k];
                Reply(ctx, 200, "{}");
                return;
            }
            if (path == "pririrex/binary/ValneLin-PririRex.msi")
            {
                string msi = Settings["msi"];   // the file a run or test gave as the release
                if (msi == null || !File.Exists(msi)) { Reply(ctx, 404, "Not found"); return; }
                var bytes = File.ReadAllBytes(msi);
                ctx.Response.ContentLength64 = bytes.Length;
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                ctx.Response.Close();
                return;
            }
            if (path == "api/v1/version")
            {
                Reply(ctx, 200, new JObject { ["version"] = Settings["version"] ?? "" }.ToString());
                return;
            }
            if (path == "api/v1/p9_details")
            {
                if (!ApiKeys.Contains(key)) { Reply(ctx, 403, "Invalid api key"); return; }
                string tag = Settings["p9:" + query["p9_ci"]];   // the account of the P9 customer id
                if (tag == null) Reply(ctx, 422, "Unknown P9 device");
                else Reply(ctx, 200, new JObject { ["account_tag"] = tag }.ToString());
                return;
            }
            if (path == "_panel/outbox")   // the e-mail with the last code the panel sent a device
            {
                Devices.TryGetValue(query["device"] ?? "", out Device d);
                Reply(ctx, d?.Code == null ? 404 : 200, d?.Code ?? "No code sent");
                return;
            }
            if (path == "_panel/whitelist")   // an agent whitelists an application in the panel
            {
                if (!Devices.TryGetValue(form["device"] ?? "", out Device d)) { Reply(ctx, 404, "Device not found"); return; }
                d.Whitelist.Add(new JObject { ["application"] = form["application"] });
                d.Event("whitelist");
                Reply(ctx, 200, "{}");
                return;
            }
            if (parts.Length < 4 || parts[0] != "api" || parts[1] != "v1" || parts[2] != "clients")
            {
                Reply(ctx, 404, "Not found");
                return;
            }
            string id = parts[3], action = parts.Length > 4 ? parts[4] : "";
            Devices.TryGetValue(id, out Device dev);

            if (action == "code")   // the client asks without an api_key
            {
                if (dev == null) { Reply(ctx, 403, "Device not found"); return; }
                const string chars = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";
                dev.Code = new string(Enumerable.Range(0, 8).Select(_ => chars[Rng.Next(chars.Length)]).ToArray());
                Console.WriteLine($"code for {id}: {dev.Code}");
                Reply(ctx, 200, "{}");
                return;
            }
            if (!ApiKeys.Contains(key)) { Reply(ctx, 403, "Invalid api key"); return; }

            if (action == "register")
            {
                if (dev != null) { Reply(ctx, 409, "Device already exists"); return; }
                if (string.IsNullOrEmpty(form["device_name"]) || string.IsNullOrEmpty(form["version"])) { Reply(ctx, 422, "Missing parameter"); return; }
                dev = new Device { Id = id, Name = form["device_name"], Version = form["version"], Geo = form["geo"], Email = form["email"] };
                Devices[id] = dev;
                dev.Event("register");
                var blocklist = (Settings["blocklist"] ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                Reply(ctx, 200, new JObject { ["device_id"] = id, ["blocklist"] = new JArray(blocklist) }.ToString());
                return;
            }
            if (dev == null) { Reply(ctx, action == "alert" ? 403 : 404, "Device not found"); return; }
            switch (action)
            {
                case "":
                    Reply(ctx, 200, Info(dev).ToString());
                    return;
                case "check":
                    Reply(ctx, 200, Info(dev).ToString());
                    return;
                case "alert":
                    if (string.IsNullOrEmpty(form["alert"])) { Reply(ctx, 422, "alert missing"); return; }
                    if (form["alert"] == "open")
                        dev.Attempts.Add(new JObject { ["created_at"] = Device.Now(), ["program"] = form["program"], ["message"] = form["message"] });
                    dev.Event("alert_" + form["alert"]);
                    Reply(ctx, 200, "{}");
                    return;
                case "enable":
                    dev.Active = true;
                    dev.Event("enable");
                    Reply(ctx, 200, "{}");
                    return;
                case "disable":
                case "uninstall":
                    if (dev.Code == null || form["code"] != dev.Code) { Reply(ctx, 422, "Incorrect code"); return; }
                    dev.Code = null;
                    dev.Active = false;
                    dev.Event(action);
                    Reply(ctx, 200, "{}");
                    return;
                case "cancel_jobs":
                    dev.Active = true;
                    dev.Event("cancel_jobs");
                    Reply(ctx, 200, "{}");
                    return;
            }
            Reply(ctx, 404, "Not found");
        }
    }
}
