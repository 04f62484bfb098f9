using System.Threading.Tasks;
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.HttpLib;
using MibeNix.LogManager;
using Newtonsoft.Json;
using static MibeNix.SessionManager.User;

namespace MibeNix.SessionManager
{
    public static class Alerter
    {
        /// <summary>
        /// Reports a block (kind such as "dns", its category, the device's country and the
        /// blocked domain) to the server.
        /// </summary>
        public static async Task sendAlert(string kind, string category, string country, string domain)
        {
            var payload = new { apikey = Env.ActiveApiKey, device_id = UserDeviceLicenceInfo.DeviceID, client = Data.Client, type = kind, category, country, domain };
            string reply = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "alerts", JsonConvert.SerializeObject(payload));
            LogFunctions.Log("DEBUG", $"Alert {kind} {domain}: {reply}");
        }
    }
}
