/*
 * Helpers shared by the test classes. They reach the panel server over HTTP, start and stop it,
 * run build outputs and C# snippets in new processes while capturing their output, poll for
 * conditions, and read or seed HKLM values and temp-folder logs. The assembly attribute turns off
 * parallel test runs, since tests share the panel server, the temp folder, one script file and
 * registry keys. Ensure and Stop both probe api/v1/version to tell whether the server is up.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Threading;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PririRex.Tests
{
    /// <summary>The web panel stand-in as the tests see it: started when it is not answering.</summary>
    public static class PanelStub
    {
        /// <summary>
        /// Base address; every request path is appended to it.
        /// </summary>
        public const string Url = "https://panel-backup.example/";
        /// <summary>
        /// The folder the test assembly runs from. Callers either pass it to Path.Combine or append
        /// file names to it directly.
        /// </summary>
        public static readonly string BuildDir = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// Uses the temp environment variable when it is set, else the system temp path.
        /// </summary>
        public static readonly string Temp = Environment.GetEnvironmentVariable("temp") ?? Path.GetTempPath();

        public static string Get(string path)
        {
            // An HTTP error that carries a response is returned as its status code name, for
            // example NotFound, instead of throwing. Errors without a response still throw.
            try { return new WebClient().DownloadString(Url + path); }
            catch (WebException ex) when (ex.Response != null) { return ((HttpWebResponse)ex.Response).StatusCode.ToString(); }
        }

        /// <summary>
        /// Sends the form as a URL-encoded body; failures are thrown to the caller.
        /// </summary>
        public static void Post(string path, string form) =>
            new WebClient { Headers = { [HttpRequestHeader.ContentType] = "application/x-www-form-urlencoded" } }.UploadString(Url + path, form);

        /// <summary>
        /// Changes the panel's behaviour by posting to its _panel/set path.
        /// </summary>
        public static void Set(string form) => Post("_panel/set", form);

        /// <summary>Runs a program of build/ as its user does and returns what it printed.</summary>
        public static string Run(string program, string args = "", string input = null)
        {
            // Runs the program under mono with its arguments appended unchanged.
            var start = new ProcessStartInfo("mono", $"\"{Path.Combine(BuildDir, program)}\" {args}")
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = input != null };
            using (var p = Process.Start(start))
            {
                // Closing standard input after writing tells the program its input has ended.
                if (input != null) { p.StandardInput.Write(input); p.StandardInput.Close(); }
                // Reads all output before waiting for exit, so a full output pipe cannot stall the
                // child.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        /// <summary>Runs C# in a fresh process (csharp, with these options and environment variables) and returns what it printed.</summary>
        public static string CSharp(string code, string options = "", params (string name, string value)[] environment)
        {
            // Every call overwrites this same script file.
            string script = Path.Combine(Temp, "fresh.csx");
            File.WriteAllText(script, code);
            var start = new ProcessStartInfo("csharp", options + " " + script) { UseShellExecute = false, RedirectStandardOutput = true };
            // Adds to the inherited environment, replacing any variable with the same name.
            foreach (var (name, value) in environment) start.EnvironmentVariables[name] = value;
            using (var p = Process.Start(start))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output.Trim();
            }
        }

        /// <summary>
        /// Checks every 100 ms, seconds*10 times, then once more at the deadline. For example, 20
        /// seconds gives 200 checks plus a final one.
        /// </summary>
        public static bool WaitFor(Func<bool> condition, int seconds = 20)
        {
            for (int i = 0; i < seconds * 10; i++) { if (condition()) return true; Thread.Sleep(100); }
            return condition();
        }

        static bool Alive()
        {
            // Get turns HTTP error statuses into return values, so any response counts as alive.
            // Only a WebException with no response means the server is down.
            try { Get("api/v1/version"); return true; } catch (WebException) { return false; }
        }

        public static void Ensure()
        {
            if (Alive()) return;
            // Starts the server through sh with exec, so the process becomes mono itself, and
            // appends its output to PanelServer.log in the temp folder.
            Process.Start(new ProcessStartInfo("sh", $"-c \"exec mono '{BuildDir}PanelServer.exe' >> '{Temp}/PanelServer.log' 2>&1\"") { UseShellExecute = false });
            // Waits up to about ten seconds, 100 probes 100 ms apart, and returns without
            // reporting if the server never answers.
            for (int i = 0; i < 100 && !Alive(); i++) Thread.Sleep(100);
        }

        public static void Stop()
        {
            // A failed quit request is ignored, for example when the server is already down.
            try { Post("_panel/quit", ""); } catch (WebException) { }
            // Waits up to about ten seconds for the server to stop answering.
            for (int i = 0; i < 100 && Alive(); i++) Thread.Sleep(100);
        }

        /// <summary>Stores a device ID where 005's ReadDeviceID finds it, as an earlier install would.</summary>
        public static string SeedDeviceId()
        {
            // A 32-character uppercase hex id without dashes.
            string id = Guid.NewGuid().ToString("N").ToUpper();
            SetMachineValue(@"SOFTWARE\ValneLin PririRex", "params", id);
            return id;
        }

        /// <summary>Sets an HKLM value and writes it out at once, so that a program started next sees it.</summary>
        public static void SetMachineValue(string keyPath, string name, object value)
        {
            using (var key = Registry.LocalMachine.CreateSubKey(keyPath))
            {
                key.SetValue(name, value);
                // Flush commits the value to the registry before the next program starts.
                key.Flush();
            }
        }

        /// <summary>
        /// Returns null when the key or value is missing, or when the value is not a string.
        /// </summary>
        public static string StoredDeviceId()
        {
            using (var key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\ValneLin PririRex"))
                return key?.GetValue("params") as string;
        }

        /// <summary>A process's command line ("" once it has ended or is a zombie).</summary>
        public static string Cmdline(Process p)
        {
            // Reads the Linux /proc entry, where the arguments are separated by NUL characters.
            try { return File.ReadAllText($"/proc/{p.Id}/cmdline"); } catch { return ""; }
        }

        public static string ReadLog(string name)
        {
            string path = Path.Combine(Temp, name);
            // A missing log reads as empty.
            return File.Exists(path) ? File.ReadAllText(path) : "";
        }
    }
}
