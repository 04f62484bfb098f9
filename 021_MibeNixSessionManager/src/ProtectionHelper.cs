using System.Threading.Tasks;
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.HttpLib;
using Newtonsoft.Json;
using static MibeNix.SessionManager.User;

namespace MibeNix.SessionManager
{
    public static class ProtectionHelper
    {
        /// <summary>
        /// Asks the server to e-mail the code that turning protection off needs.
        /// </summary>
        public static async Task<string> RequestProtectionDisable() =>
            await Post("devices/code", new { apikey = Env.ActiveApiKey, device_id = UserDeviceLicenceInfo.DeviceID, identifier = UserDeviceLicenceInfo.DeviceID, client = Data.Client });

        /// <summary>
        /// Turns this device's protection on or off on the server; turning it off takes the
        /// e-mailed code.
        /// </summary>
        public static async Task<string> SetProtection(bool enabled, string source, string code) =>
            await Post("devices/protection", new { apikey = Env.ActiveApiKey, device_id = UserDeviceLicenceInfo.DeviceID, identifier = UserDeviceLicenceInfo.DeviceID, protection = enabled, source, code, client = Data.Client });

        private static async Task<string> Post(string endpoint, object payload)
        {
            string responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + endpoint, JsonConvert.SerializeObject(payload));
            return await ServerResponder.CheckServerReply(responseString)
                ?? await ServerResponder.ReplyToServer("success", "OK", 200, "");
        }
    }
}
