/*
 * Exercises the command-line configure program by loading its assembly and calling its non-public
 * static Main with the console captured. Each test then checks Main's printed result and the
 * client record the panel served by PanelStub holds. The constructor makes sure the panel runs and
 * writes the email file that Main reads. Dispose deletes that file, so each test starts from a
 * known address unless it rewrites or removes the file. Every test seeds a device id through
 * PanelStub before calling Main.
 */
using System;
using System.IO;
using System.Reflection;
using Newtonsoft.Json.Linq;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>023 pririrex.cmdconfigure.exe: its Main against the panel stand-in.</summary>
    public class CmdConfigureTests : IDisposable
    {
        const string EmailFile = "/Temp/email.txt";   // the Windows folder is "" under Mono

        public CmdConfigureTests()
        {
            PanelStub.Ensure();
            Directory.CreateDirectory("/Temp");
            File.WriteAllText(EmailFile, "user@example.com");
        }

        public void Dispose() => File.Delete(EmailFile);

        /// <summary>
        /// Main is found by reflection because it is not public.
        /// </summary>
        static string RunMain(params string[] args)
        {
            var main = Assembly.LoadFrom(PanelStub.BuildDir + "pririrex.cmdconfigure.exe")
                .GetType("ValneLin.PririRex.CmdConfigure.Program")
                .GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static);
            var output = new StringWriter();
            var before = Console.Out;
            // Console.Out is swapped for a StringWriter and restored in finally even when Invoke
            // throws, so later tests still print to the real console.
            Console.SetOut(output);
            try { main.Invoke(null, new object[] { args }); }
            finally { Console.SetOut(before); }
            return output.ToString();
        }

        [Fact]
        public void NewDeviceIsRegisteredAndTheInstallerStarted()
        {
            string id = PanelStub.SeedDeviceId();
            string installs = PanelStub.ReadLog("stand-ins.log");

            Assert.Equal("success", RunMain().Trim());

            var device = JObject.Parse(PanelStub.Get($"api/v1/clients/{id}?api_key=YOUR_API_KEY"));
            Assert.Equal("user@example.com", (string)device["email"]);
            Assert.Contains(Environment.MachineName, (string)device["device_name"]);
            Assert.Equal(ValneLin.PririRex.Culture.CultureInformation.CultureUITwoLetter(), (string)device["geo"]);
            Assert.Contains("SilentConfigure: Device Succesfully Registered", PanelStub.ReadLog("pririrex.log"));
            // The installer is started without waiting for it, so the test pauses before checking
            // that the log grew.
            System.Threading.Thread.Sleep(1500);
            Assert.True(PanelStub.ReadLog("stand-ins.log").Length > installs.Length, "pririrex.installer.exe was not started");
        }

        [Fact]
        public void EmailIsSentAsTheFileHoldsItWithoutTheEditorsNewline()
        {
            string id = PanelStub.SeedDeviceId();
            // The trailing newline must not reach the panel: the stored email is the address
            // without it.
            File.WriteAllText(EmailFile, "user+pririrex@example.com\n");

            Assert.Equal("success", RunMain().Trim());
            Assert.Equal("user+pririrex@example.com", (string)JObject.Parse(PanelStub.Get($"api/v1/clients/{id}?api_key=YOUR_API_KEY"))["email"]);
        }

        [Fact]
        public void KnownDeviceStopsUnlessBypassRegistersANewId()
        {
            string id = PanelStub.SeedDeviceId();
            // The first run registers the seeded id, so the second run without arguments must stop
            // and keep that id.
            RunMain();

            Assert.Equal("Device already exists.", RunMain().Trim());
            Assert.Equal(id, PanelStub.StoredDeviceId());

            // With the bypass argument a new id is stored, 64 uppercase hex characters, and is
            // registered with the same email.
            Assert.Equal("success", RunMain("bypass").Trim());
            string newId = PanelStub.StoredDeviceId();
            Assert.Matches("^[0-9A-F]{64}$", newId);
            Assert.Contains("user@example.com", PanelStub.Get($"api/v1/clients/{newId}?api_key=YOUR_API_KEY"));
        }

        [Fact]
        public void MissingEmailFileStopsBeforeThePanel()
        {
            string id = PanelStub.SeedDeviceId();
            File.Delete(EmailFile);

            Assert.Equal("Email.txt file does not exist.", RunMain().Trim());
            // NotFound shows the panel never received a registration for the seeded id.
            Assert.Equal("NotFound", PanelStub.Get($"api/v1/clients/{id}?api_key=YOUR_API_KEY"));
        }

        [Fact]
        public void UnreachablePanelGivesTheRegisterErrorText()
        {
            PanelStub.SeedDeviceId();
            // The panel is stopped so the register call fails; finally restarts it so the
            // following tests find it running.
            PanelStub.Stop();
            try
            {
                string output = RunMain().Trim();
                Assert.StartsWith("Failed to configure: INVALID_REGISTER - ", output);
            }
            finally { PanelStub.Ensure(); }
        }
    }
}
