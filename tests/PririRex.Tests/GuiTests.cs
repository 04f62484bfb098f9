/*
 * Starts PririRex.exe as a child mono process and talks to it with PipeClient over the
 * PririRexPipe pipe. Each test checks what the program answers, prints or logs. Gui gathers the
 * child's standard output under a lock, waits for the web UI load line, and kills the child on
 * dispose if it still runs. The portal read through SessionManagerTests.PortalGet records web UI
 * requests, so tests compare the headers and page counts kept there.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using MibeNix.CommonLib;
using Newtonsoft.Json.Linq;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>014 PririRex.exe, started as its user does (under Xvfb), driven over its pipe as the service does.</summary>
    public class GuiTests
    {
        sealed class Gui : IDisposable
        {
            public readonly Process Process;
            readonly System.Text.StringBuilder output = new System.Text.StringBuilder();

            public Gui(string args = "")
            {
                Process = Process.Start(new ProcessStartInfo("mono", $"\"{Path.Combine(PanelStub.BuildDir, "PririRex.exe")}\" {args}") { UseShellExecute = false, RedirectStandardOutput = true });
                Process.OutputDataReceived += (s, e) => { lock (output) output.AppendLine(e.Data); };
                Process.BeginOutputReadLine();
                // A failing wait reports the output gathered up to that point as the assertion
                // message.
                Assert.True(PanelStub.WaitFor(() => Output.Contains("Load " + WebUi)), Output);
            }

            public string Output { get { lock (output) return output.ToString(); } }

            public void Dispose()
            {
                if (!Process.HasExited) Process.Kill();
            }
        }

        const string WebUi = "https://ast.prod-portal.example:88/";

        static JObject WebUiRequests() => JObject.Parse(SessionManagerTests.PortalGet("_portal/webui"));

        static string Send(string name, params string[] args) => PipeClient.SendFunctionToPipe(name, args, "PririRexPipe").Result;

        [Fact]
        public void StartLoadsTheWebUiWithTheClientHeadersAndASecondStartShowsTheFirst()
        {
            using (var gui = new Gui())
            {
                var seen = WebUiRequests();
                Assert.Equal("ATC", (string)seen["headers"]["X-client"]);
                Assert.Equal("YOUR_API_KEY", (string)seen["headers"]["X-api-key"]);
                Assert.Contains("Load " + WebUi + ": 200", gui.Output);

                // The second start finishes on its own: it finds the first instance, shows its
                // window and logs that, while the first keeps running.
                PanelStub.Run("PririRex.exe");
                Assert.True(PanelStub.WaitFor(() => (int)WebUiRequests()["pages"] == (int)seen["pages"] + 1));   // ShowWindow reloads the page
                Assert.EndsWith("PririRex is already running; its window was shown.", PanelStub.ReadLog("Pririrex.log").TrimEnd());
                Assert.False(gui.Process.HasExited);
            }
        }

        [Fact]
        public void PipeCommandsRunOnThePageAndAnswer()
        {
            using (var gui = new Gui("/minimized"))
            {
                // The path holds a backslash and a quote; the expected script has it in double
                // quotes with both escaped for a single-quoted JavaScript string.
                Assert.Equal("ok", Send("ShowAlert", "Rule 1", @"C:\a'b", "App"));
                Assert.Equal("unstalling_countdown", Send("ShowUninstall"));
                Assert.Equal("disabled", Send("disableBrowserPlugin"));
                Assert.Equal("enabled", Send("enableBrowserPlugin"));
                // Unknown names and wrong argument counts get these error words instead of a
                // script.
                Assert.Equal("unknown_function", Send("Nope"));
                Assert.Equal("parameter_mismatch", Send("ShowAlert", "only one"));
                // Scripts are printed asynchronously; waiting for the last one means all six are
                // in the output before it is split.
                Assert.True(PanelStub.WaitFor(() => gui.Output.Contains("setProtectionSwitch('browserpluginswitch', 'protection-sw', true)")));
                // 21 is the length of "EvaluateScriptAsync: ", the prefix each printed script
                // carries.
                string[] scripts = gui.Output.Split('\n').Where(l => l.StartsWith("EvaluateScriptAsync: ")).Select(l => l.Substring(21).TrimEnd()).ToArray();
                Assert.Equal(new[]
                {
                    @"openAlertTrigger('Rule 1', '""C:\\a\'b""', 'App');",
                    "openCountdown('uninstall', 60, 'uninstall');",
                    "localStorage.setItem('browser_plugin', 'false')",
                    "setProtectionSwitch('browserpluginswitch', 'protection-sw', false)",
                    "localStorage.setItem('browser_plugin', 'true')",
                    "setProtectionSwitch('browserpluginswitch', 'protection-sw', true)",
                }, scripts);
            }
        }

        [Fact]
        public void EverySupportChatAppHasAHashKey()
        {
            var gui = System.Reflection.Assembly.LoadFrom(PanelStub.BuildDir + "PririRex.exe");
            var id = gui.GetType("MibeNix.GUI.Models.SupportChatHelper+CustomerlyID");
            // Each value of the app-id enum is set on the static SetAppId property, and HashKey
            // must then be non-null.
            foreach (object app in Enum.GetValues(gui.GetType("MibeNix.GUI.Models.SupportChatHelper+CustomerlyAppIDs")))
            {
                id.GetProperty("SetAppId").SetValue(null, app);
                Assert.NotNull(id.GetProperty("HashKey").GetValue(null));
            }
        }

        [Fact]
        public void RestartStartsASkipMutexCopyAndCloseAppEndsIt()
        {
            string script = Path.Combine(PanelStub.Temp, "restart.csx");
            // The script points ASExePath at the built executable before calling RestartApp, so
            // the restart launches that build.
            File.WriteAllText(script, $@"typeof(MibeNix.DataLib.PririRexData).GetField(""ASExePath"").SetValue(null, @""{PanelStub.BuildDir}/PririRex.exe"");
MibeNix.GUI.Classes.ExitApp.RestartApp();");
            // Mono's csharp script runner references the GUI assembly and its common library and
            // runs the script.
            var restart = Process.Start(new ProcessStartInfo("csharp", $"-r:{PanelStub.BuildDir}/PririRex.CommonLib.dll -r:{PanelStub.BuildDir}/PririRex.exe -r:System.Windows.Forms {script}") { UseShellExecute = false });
            restart.WaitForExit();
            Process started = null;
            // Cmdline gives the NUL-separated arguments, so /skipmutex must come right after the
            // executable path.
            Assert.True(PanelStub.WaitFor(() => (started = Process.GetProcesses().FirstOrDefault(p => PanelStub.Cmdline(p).Contains("PririRex.exe\0/skipmutex"))) != null));
            Assert.True(PanelStub.WaitFor(() => Send("ShowWindow") == "ok"));

            Assert.Equal("ok", PipeClient.SendMessageToPipe("CLOSE_APP").Result);
            Assert.True(PanelStub.WaitFor(() => PanelStub.Cmdline(started) == ""));   // not a child of this process: gone or a zombie
            // Once the app has closed, the pipe client answers pipe_closed.
            Assert.Equal("pipe_closed", Send("ShowWindow"));
        }
    }
}
