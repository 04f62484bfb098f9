/*
 * Drives the registration window frmStart in this process through FormDriver. Each test opens the
 * form, fills the email box and the two check boxes, and clicks the register button. It then
 * compares the message boxes the form showed with the device record on the panel. The constructor
 * makes sure the panel runs, removes the email file and seeds a device id. Dispose releases the
 * last opened form and removes the file again. Expected texts come from the string table for the
 * current UI culture, so index 0 is compared without fixing its wording.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using ValneLin.PririRex.Configure;
using ValneLin.PririRex.Culture;
using Xunit;
using static PririRex.Tests.FormDriver;

namespace PririRex.Tests
{
    /// <summary>016 pririrex.configure.exe: the registration window against the panel stand-in.</summary>
    public class ConfigureTests : IDisposable
    {
        const string EmailFile = "/Temp/email.txt";
        readonly string[] strings = CultureInformation.LoadStrings();
        readonly string id;
        /// <summary>
        /// Holds the last window opened here or by the threaded test, so Dispose can release it.
        /// </summary>
        frmStart form;

        public ConfigureTests()
        {
            PanelStub.Ensure();
            Directory.CreateDirectory("/Temp");
            File.Delete(EmailFile);
            id = PanelStub.SeedDeviceId();
        }

        public void Dispose() { form?.Dispose(); File.Delete(EmailFile); }

        frmStart Open()
        {
            form = new frmStart();
            // Show runs inside Act so any message box raised while the form loads is recorded and
            // closed.
            Act(() => form.Show());
            return form;
        }

        void Fill(string email, bool tos = true, bool verify = true)
        {
            Find<TextBox>(form, "TextBox2").Text = email;
            Find<CheckBox>(form, "chkTos").Checked = tos;
            Find<CheckBox>(form, "chkVerify").Checked = verify;
        }

        void Register(string email, bool tos = true, bool verify = true)
        {
            // Messages is cleared first, so each assertion sees only the boxes this click
            // produced.
            Messages.Clear();
            Fill(email, tos, verify);
            Click(form, "Button1");
        }

        static JObject Device(string deviceId) => JObject.Parse(PanelStub.Get($"api/v1/clients/{deviceId}?api_key=YOUR_API_KEY"));

        [Fact]
        public void NewDeviceIsRegisteredAndTheInstallerStarted()
        {
            string installs = PanelStub.ReadLog("stand-ins.log");
            Open();
            Register("new@example.com");
            // A successful registration shows exactly one box, the table's first string, and then
            // hides the window.
            Assert.Equal(new[] { strings[0] }, Messages.ToArray());
            Assert.Equal("new@example.com", (string)Device(id)["email"]);
            Assert.True(PanelStub.WaitFor(() => PanelStub.ReadLog("stand-ins.log").Length > installs.Length), "installer not started");
            Assert.False(form.Visible);
        }

        [Fact]
        public void MissingTicksSendNothing()
        {
            Open();
            // Both attempts lack a tick, yet the expected list has one entry, because the second
            // Register clears what the first one showed.
            Register("a@example.com", tos: false);
            Register("a@example.com", verify: false);
            Assert.Equal(new[] { "Please check the required checkboxes first agreeing to our terms and conditions." }, Messages.ToArray());
            Assert.Equal("NotFound", PanelStub.Get($"api/v1/clients/{id}?api_key=YOUR_API_KEY"));
        }

        [Fact]
        public void EmptyEmailIsRefused()
        {
            Open();
            Register("");
            Assert.Equal(new[] { "Please insert valid email." }, Messages.ToArray());
            // Register clears Messages again, so this checks that the malformed address alone
            // gives the same refusal.
            Register("email...");
            Assert.Equal(new[] { "Please insert valid email." }, Messages.ToArray());
        }

        [Fact]
        public void DeviceOfThisMachineSkipsToTheInstallerAndEnds()
        {
            // The device is registered from this machine with an older email beforehand, so the
            // form finds it already attached.
            ValneLin.PririRex.Common.webfunctions.httpWebRequest.getRESTApi(id, "register", "old@example.com");
            string installs = PanelStub.ReadLog("stand-ins.log");
            var program = new System.Threading.Thread(() =>   // as Program.Main runs it: it returns once the program ends
            {
                form = new frmStart();
                // The timer fires 500 ms after the message loop starts, then fills the form and
                // clicks from inside that loop.
                using (var register = new Timer { Interval = 500 })
                {
                    register.Tick += (s, e) =>
                    {
                        register.Stop();
                        Fill("new@example.com");
                        Find<Button>(form, "Button1").PerformClick();   // not Click: its DoEvents would take the quit message
                    };
                    register.Start();
                    Messages.Clear();
                    Act(() => Application.Run(form));
                }
            });
            program.SetApartmentState(System.Threading.ApartmentState.STA);
            program.Start();
            // Join waits up to 20 seconds; on timeout the thread is aborted so the run does not
            // hang on a message loop that never ends.
            bool ended = program.Join(20000);
            if (!ended) program.Abort();
            Assert.True(ended, "the program did not end");
            Assert.Equal(new[] { "DeviceID already attached to dashboard for this machine, skipping to final step." }, Messages.ToArray());
            // The email stays the old one, showing the click did not register again.
            Assert.Equal("old@example.com", (string)Device(id)["email"]);
            Assert.True(PanelStub.WaitFor(() => PanelStub.ReadLog("stand-ins.log").Length > installs.Length), "installer not started");
        }

        [Fact]
        public void DeviceOfAnotherMachineRegistersANewId()
        {
            // Registering the seeded id under another device name ties it to another machine, so
            // the form must create a new id.
            PanelStub.Post($"api/v1/clients/{id}/register", "api_key=YOUR_API_KEY&device_name=Windows/OTHER-PC&version=1.0.0");
            Open();
            Register("new@example.com");
            Assert.Equal(new[] { strings[0] }, Messages.ToArray());
            string newId = PanelStub.StoredDeviceId();
            Assert.NotEqual(id, newId);
            Assert.Equal("new@example.com", (string)Device(newId)["email"]);
        }

        [Fact]
        public void EmailComesFromTheFileOrTheP9AccountTag()
        {
            File.WriteAllText(EmailFile, "file@example.com\n");
            // A trailing newline in the file is dropped when the email fills TextBox2.
            Assert.Equal("file@example.com", Find<TextBox>(Open(), "TextBox2").Text);
            form.Dispose();

            File.Delete(EmailFile);
            string dir = Path.Combine(PanelStub.Temp, "p9cert");
            Directory.CreateDirectory(dir);
            // openssl makes a CA and a leaf certificate whose CN carries the tag cust42; the leaf
            // is added to the machine's personal store, and PanelStub.Set maps that tag to an
            // email.
            foreach (string args in new[] {
                "req -x509 -newkey rsa:2048 -nodes -keyout ca.key -out ca.pem -subj \"/CN=Panorama9 CA\" -days 2",
                "req -newkey rsa:2048 -nodes -keyout leaf.key -out leaf.csr -subj /CN=cust42.p9.local",
                "x509 -req -in leaf.csr -CA ca.pem -CAkey ca.key -CAcreateserial -out leaf.pem -days 2" })
                Process.Start(new ProcessStartInfo("openssl", args) { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardError = true }).WaitForExit();
            var store = new X509Store("MY", StoreLocation.LocalMachine);
            store.Open(OpenFlags.ReadWrite);
            var cert = new X509Certificate2(Path.Combine(dir, "leaf.pem"));
            store.Add(cert);
            PanelStub.Set("p9:cust42=tagged@example.com");
            try
            {
                Assert.Equal("tagged@example.com", Find<TextBox>(Open(), "TextBox2").Text);
                Assert.Contains("P9CID: cust42", PanelStub.ReadLog("pririrex.log"));
            }
            finally { store.Remove(cert); store.Close(); }
        }
    }
}
