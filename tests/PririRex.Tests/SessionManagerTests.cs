using System;
using System.IO;
using System.Net;
using System.Threading.Tasks;
using MibeNix.CipherLib;
using MibeNix.CommonLib;
using MibeNix.DataLib;
using MibeNix.SessionManager;
using Newtonsoft.Json.Linq;
using Xunit;

namespace PririRex.Tests
{
    /// <summary>021 PririRex.SessionManager.dll against the portal stand-in.</summary>
    public class SessionManagerTests
    {
        const string Portal = "https://ast.prod-portal.example/";

        public SessionManagerTests()
        {
            CheckEnv.checkEnvironment();
            // xUnit builds a new instance for each test, so every test gets its own device ID.
            User.UserDeviceLicenceInfo.DeviceID = "DEVICE-" + Guid.NewGuid().ToString("N");
        }

        internal static string PortalGet(string path) => new WebClient().DownloadString(Portal + path);
        static void Mode(string mode) => new WebClient().UploadString(Portal + "_portal/set", "{\"mode\":\"" + mode + "\"}");
        /// <summary>
        /// EscapeDataString keeps the '@' and any other reserved characters of the identifier
        /// intact in the query.
        /// </summary>
        static string MailedCode(string identifier) => PortalGet("_portal/code?identifier=" + Uri.EscapeDataString(identifier));
        static (string status, string message, int code, JToken data) Parse(string reply)
        {
            var o = JObject.Parse(reply);
            // The (int) cast throws when a reply has no code field, so every reply the tests parse
            // must carry one.
            return ((string)o["status"], (string)o["message"], (int)o["code"], o["data"]);
        }

        [Fact]
        public async Task SecureTokenMustBeThisDevices()
        {
            // A token bound to this device's ID verifies to its payload, one bound to another
            // device gives "invalid device", and a string that is not a token gives "no
            // principal".
            string token = await Jwt.GenerateJwtToken("user-data", User.UserDeviceLicenceInfo.DeviceID);
            Assert.Equal("user-data", await Validator.VerifySecureToken(token));
            string other = await Jwt.GenerateJwtToken("user-data", "OTHER-DEVICE");
            Assert.Equal("invalid device", await Validator.VerifySecureToken(other));
            Assert.Equal("no principal", await Validator.VerifySecureToken("not.a.token"));
        }

        [Fact]
        public async Task LicenceAndTimestampWindows()
        {
            // The licence expiry is given as a date string: a day ahead passes, while a day behind
            // or an unparsable string fails.
            Assert.True(Validator.isLicenceValid(DateTime.Now.AddDays(1).ToString()));
            Assert.False(Validator.isLicenceValid(DateTime.Now.AddDays(-1).ToString()));
            Assert.False(Validator.isLicenceValid("not a date"));
            long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
            // With a 60 s window, a timestamp 30 s old passes and one 120 s old fails, in both the
            // synchronous and the async form.
            Assert.True(Validator.IsTimestampValid(now - 30, 60));
            Assert.False(Validator.IsTimestampValid(now - 120, 60));
            Assert.True(await Validator.IsTimestampValidAsync(now, 60));
            Assert.False(await Validator.IsTimestampValidAsync(now - 120, 60));
        }

        [Fact]
        public async Task ClockDriftSwitchesToNetworkTimeAndResyncs()
        {
            Ntp.Start(120);
            Ntp.ExpireCache();
            try
            {
                // The flag is cleared first, so its turning true shows that this check switched to
                // network time.
                PririRexData.useNetworkTimestamp = false;
                await Validator.CheckSystemClockAsync();
                Assert.True(PanelStub.WaitFor(() => PririRexData.useNetworkTimestamp));
                string log = File.ReadAllText(PririRexData.IGErrorLogFile);
                Assert.Contains("System clock is out of sync by", log);
                Assert.True(PanelStub.WaitFor(() => File.ReadAllText(PririRexData.IGErrorLogFile).Contains("Time resync completed, using network timestamp")));
            }
            finally { Ntp.Stop(); PririRexData.useNetworkTimestamp = false; }
        }

        [Fact]
        public async Task EmailCodeLogsInAndAWrongCodeIsRefused()
        {
            string email = Guid.NewGuid().ToString("N") + "@example.com";
            // The wrong code 000000 gets "Incorrect code" with 404, while the mailed code logs in
            // with 200, returns the email in data and marks the user logged in.
            Assert.Equal("success", Parse(await VerifyHelper.SendCode(email, "email")).status);
            Assert.Equal(("error", "Incorrect code", 404), Take3(await VerifyHelper.Verify(email, "pw", "000000", "en", "email")));

            var login = Parse(await VerifyHelper.Verify(email, "pw", MailedCode(email), "en", "email"));
            Assert.Equal(("success", 200), (login.status, login.code));
            Assert.Equal(email, (string)login.data["Email"]);
            Assert.True(User.UserStatus.IsLoggedIn);
        }

        static (string, string, int) Take3(string reply) { var r = Parse(reply); return (r.status, r.message, r.code); }

        [Fact]
        public async Task PasswordResetStoresTheEmailAndSendsTheNewHash()
        {
            string email = Guid.NewGuid().ToString("N") + "@example.com";
            await VerifyHelper.SendCode(email, "reset");
            string code = MailedCode(email);
            // The reset flow stores the email in resetemail, checks the same code again with
            // "reset_check", then sets the new password; afterwards the old password gets 401 and
            // the new one succeeds.
            Assert.Equal(("success", "OK", 200), Take3(await VerifyHelper.Verify(email, "", code, "en", "reset")));
            Assert.Equal(email, PririRexData.resetemail);
            Assert.Equal(200, Parse(await VerifyHelper.Verify(email, "", code, "en", "reset_check")).code);
            Assert.Equal(("success", "reset", 200), Take3(await VerifyHelper.VerifyReset(email, "new-password", code)));

            Assert.Equal(("error", "Invalid credentials", 401), Take3(await LoginHelper.LoginUser(email, "old-password", "en", "1", "")));
            Assert.Equal("success", Parse(await LoginHelper.LoginUser(email, "new-password", "en", "1", "")).status);
        }

        [Fact]
        public async Task DeviceUninstallAndDisableCodes()
        {
            string email = Guid.NewGuid().ToString("N") + "@example.com";
            await VerifyHelper.SendCode(email, "device");
            Assert.Equal("success", Parse(await VerifyHelper.Verify(email, "pw", MailedCode(email), "en", "device")).status);

            await VerifyHelper.SendCode(email, "uninstall");
            // 111111 serves as a wrong code here, refused with 404, before the mailed code
            // succeeds.
            Assert.Equal(404, Parse(await VerifyHelper.Verify(email, "pw", "111111", "en", "uninstall")).code);
            Assert.Equal("success", Parse(await VerifyHelper.Verify(email, "pw", MailedCode(email), "en", "uninstall")).status);

            string device = User.UserDeviceLicenceInfo.DeviceID;
            // The disable code is sent to the device ID, not the email, so it is read back with
            // the device ID; protection goes from true to false only after the right code.
            Assert.Equal("success", Parse(await VerifyHelper.SendCode(device, "disable")).status);
            Assert.Equal(404, Parse(await VerifyHelper.Verify(email, "pw", "111111", "en", "disable")).code);
            Assert.True((bool)JObject.Parse(PortalGet("_portal/device?id=" + device))["protection"]);
            Assert.Equal(("success", "OK", 200), Take3(await VerifyHelper.Verify(email, "pw", MailedCode(device), "en", "disable")));
            Assert.False((bool)JObject.Parse(PortalGet("_portal/device?id=" + device))["protection"]);
        }

        [Fact]
        public async Task StaleOrEmptyRepliesAreRefused()
        {
            string email = Guid.NewGuid().ToString("N") + "@example.com";
            try
            {
                // A stale reply is refused with 9101 and an empty one with 9100.
                Mode("stale");
                Assert.Equal(9101, Parse(await VerifyHelper.SendCode(email, "email")).code);
                Mode("null");
                Assert.Equal(9100, Parse(await VerifyHelper.SendCode(email, "email")).code);
            }
            finally { Mode(""); }

            // No reply at all: the requests that check no timestamp refuse it as well.
            Env.ActiveAPIUrl = "https://ast.prod-portal.example:1/api/v1/";
            // Env.ActiveAPIUrl is shared static state, so the finally block reruns
            // checkEnvironment to restore it for later tests.
            try
            {
                Assert.Equal(9100, Parse(await VerifyHelper.SendCode(email, "reset")).code);
                Assert.Equal(9100, Parse(await VerifyHelper.SendCode(email, "device")).code);
                Assert.Equal(9100, Parse(await VerifyHelper.VerifyReset(email, "new-password", "123456")).code);
            }
            finally { CheckEnv.checkEnvironment(); }
        }

        [Fact]
        public async Task AlertsReachThePortal()
        {
            await Alerter.sendAlert("dns", "malware", "DK", "bad.example");
            var alert = JArray.Parse(PortalGet("_portal/alerts")).Last;
            Assert.Equal(("dns", "malware", "DK", "bad.example", User.UserDeviceLicenceInfo.DeviceID),
                ((string)alert["type"], (string)alert["category"], (string)alert["country"], (string)alert["domain"], (string)alert["device_id"]));
        }
    }
}
