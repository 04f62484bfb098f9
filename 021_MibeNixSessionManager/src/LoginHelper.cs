/*
 * Posts a login to the server, checks the reply with ServerResponder, copies the returned user and
 * licence details into the shared UserDeviceLicenceInfo and UserStatus, and answers with a JSON
 * reply that carries them.
 */
using System.Threading.Tasks;
using MibeNix.CipherLib;
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.HttpLib;
using Newtonsoft.Json;
using static MibeNix.SessionManager.User;

namespace MibeNix.SessionManager
{
    public static class LoginHelper
    {
        /// <summary>
        /// Logs the user in on this device and keeps the user's and licence's details for the
        /// session; answers with the flattened login data.
        /// </summary>
        public static async Task<string> LoginUser(string username, string password, string lang, string remember, string token)
        {
            // The password is sent through Hash.ComputeSha256Hash, and a null password is replaced
            // by an empty string first.
            var payload = new
            {
                identifier = new { username, client = Data.Client },
                password = Hash.ComputeSha256Hash(password ?? ""),
                device_id = UserDeviceLicenceInfo.DeviceID,
                lang, remember, token,
                apikey = Env.ActiveApiKey
            };
            string responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/login", JsonConvert.SerializeObject(payload));
            // A non-null value is the error answer for the first check that failed, and it is
            // returned before any session state is changed.
            string failed = await ServerResponder.CheckServerReply(responseString);
            if (failed != null) return failed;

            // Every read below uses ?., so a reply without a user or licence still marks the
            // session as logged in, with null details.
            var user = JsonConvert.DeserializeObject<LoginResponse>(responseString).user;
            var licence = user?.current_license;
            UserDeviceLicenceInfo.Email = user?.email;
            UserDeviceLicenceInfo.Name = user?.name;
            UserDeviceLicenceInfo.Phone = user?.phone;
            UserDeviceLicenceInfo.BirthDate = user?.birthdate;
            UserDeviceLicenceInfo.LicenceKey = licence?.license_key;
            UserDeviceLicenceInfo.ExpiryDate = licence?.expiry_date;
            UserStatus.IsLoggedIn = true;
            UserStatus.Expired = !Validator.isLicenceValid(licence?.expiry_date);

            // The FlatLoginResponse becomes the data field beside status "success", message "OK"
            // and code 200.
            return await ServerResponder.ReplyToServer("success", "OK", 200, new FlatLoginResponse
            {
                Status = "success",
                LoggedIn = true,
                Name = user?.name,
                Email = user?.email,
                BirthDate = user?.birthdate,
                Phone = user?.phone,
                Country = user?.country,
                LicenceType = licence?.type,
                LicenceKey = licence?.license_key,
                ExpiryDate = licence?.expiry_date
            });
        }
    }
}
