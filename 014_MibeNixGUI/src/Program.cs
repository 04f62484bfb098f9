using System;
using System.Drawing;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using CefSharp;
using CefSharp.WinForms;
using MibeNix.CommonLib;
using MibeNix.DataLib;
using MibeNix.GUI.Classes;
using MibeNix.IPC;
using MibeNix.LogManager;

namespace MibeNix.GUI
{
    /// <summary>
    /// PririRex.exe: the window "ValneLin PririRex" with the browser on the web UI, and the pipe
    /// "PririRexPipe" on which the service sends it commands, one line each way: "runfunction=Name"
    /// or "runfunction=Name:a::b" runs a GuiOps function and answers its result ("ok" when it has
    /// none) or the invoker's status (unknown_function, parameter_mismatch, error); "CLOSE_APP" ends
    /// the program. Arguments: /skipmutex (a restart: no check for a running instance), /minimized.
    /// </summary>
    public static class Program
    {
        public const string PipeName = "PririRexPipe";
        public static Form MainForm { get; private set; }
        static readonly CancellationTokenSource pipeCts = new CancellationTokenSource();

        [STAThread]
        static void Main(string[] args)
        {
            bool Has(string arg) => args.Contains(arg, StringComparer.OrdinalIgnoreCase);
            // An instance that is already running answers on its pipe: it shows its window, and this
            // start ends.
            if (!Has("/skipmutex"))
            {
                string answer = PipeClient.SendFunctionToPipe("ShowWindow", null, PipeName).Result;
                if (answer != "pipe_closed" && answer != "")
                {
                    LogFunctions.Log("INFO", "PririRex is already running; its window was shown.");
                    return;
                }
            }

            CheckEnv.checkEnvironment();
            Cef.Initialize(new CefSettings { CachePath = Path.Combine(PririRexData.ASDataFolder, "cache") });
            Application.EnableVisualStyles();
            MainForm = new Form { Text = "ValneLin PririRex", Size = new Size(1100, 720), StartPosition = FormStartPosition.CenterScreen };
            if (Has("/minimized")) MainForm.WindowState = FormWindowState.Minimized;
            CefSettingsCallbacks.cefMain = new ChromiumWebBrowser(Env.ActiveWebUIUrl) { Dock = DockStyle.Fill, RequestHandler = new BrowserRequestHandler() };
            MainForm.Controls.Add(CefSettingsCallbacks.cefMain);

            FunctionInvoker.RegisterType<GuiOps>();
            MainForm.Load += (s, e) => Task.Run(() => RunPipeServer(pipeCts.Token));
            Application.Run(MainForm);
            CancelPipeOperations();
            Cef.Shutdown();
        }

        public static void CancelPipeOperations() => pipeCts.Cancel();

        static async Task RunPipeServer(CancellationToken token)
        {
            while (!token.IsCancellationRequested)
            {
                var server = new NamedPipeServerStream(PipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
                try
                {
                    await server.WaitForConnectionAsync(token);
                }
                catch (Exception ex)
                {
                    server.Dispose();
                    if (!token.IsCancellationRequested) LogFunctions.Log("ERROR", "GUI pipe server stopped: " + ex.Message);
                    return;
                }
                _ = Task.Run(() => Serve(server));
            }
        }

        static void Serve(NamedPipeServerStream server)
        {
            using (server)
            {
                try
                {
                    var reader = new StreamReader(server);
                    var writer = new StreamWriter(server) { AutoFlush = true };
                    string line = reader.ReadLine() ?? "";
                    if (line == "CLOSE_APP")
                    {
                        writer.WriteLine("ok");
                        ExitApp.HandleCloseMessage();
                    }
                    string answer = "unknown_function";
                    if (line.StartsWith("runfunction="))
                    {
                        string call = line.Substring("runfunction=".Length);
                        int colon = call.IndexOf(':');
                        string name = colon < 0 ? call : call.Substring(0, colon);
                        string[] parameters = colon < 0 ? null : call.Substring(colon + 1).Split(new[] { "::" }, StringSplitOptions.None);
                        // The functions work on the window, so they run on its thread.
                        var (status, result) = ((string, string))MainForm.Invoke(new Func<(string, string)>(() => FunctionInvoker.Invoke(name, parameters)));
                        answer = status == "ok" ? result ?? "ok" : status;
                    }
                    writer.WriteLine(answer);
                }
                catch (Exception ex)
                {
                    LogFunctions.Log("ERROR", "GUI pipe: " + ex.Message);
                }
            }
        }
    }
}
