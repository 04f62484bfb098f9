/*
 * Defines the session's data shapes. UserStatus and UserDeviceLicenceInfo hold process-wide login
 * and user, device and licence state in static properties, so every part of the program reads and
 * writes one shared copy. The other nested classes are plain objects that Newtonsoft.Json fills
 * from server replies for stats, live data, activation and login. FlatLoginResponse re-emits login
 * details one level deep. Validator reads UserDeviceLicenceInfo.DeviceID when checking a token, so
 * that value must be set first.
 */
using MibeNix.CipherLib;
using MibeNix.CommonLib;
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.LogManager;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.IO.Pipes;
using System.Collections.Generic;


namespace MibeNix.SessionManager
{
    /// <summary>
    /// Session Manager for the PririRex private antivirus
    /// </summary>
    public class User
    {
        public User() { }

        /// <summary>
        /// All members are static, so the whole process shares one login state that no User
        /// instance holds. It starts logged out, not expired, and with an empty token.
        /// </summary>
        public static class UserStatus
        {
            public static bool IsLoggedIn { get; set; } = false;
            public static bool Expired { get; set; } = false;
            public static string jwt { get; set; } = string.Empty;
            /// <summary>
            /// The initializer runs once, before UserStatus is first used, so a later change to
            /// Data.Client does not reach this value unless it is assigned again.
            /// </summary>
            public static string client { get; set; } = MibeNix.Custom.Data.Client; // Client name for the license key

        }

        /// <summary>
        /// The reply's "data" object is read as a dictionary keyed by its property names. For
        /// example, {"data":{"a":{"name":"x","value":3}}} gives SoftwareStats["a"].value == 3.
        /// </summary>
        public class ServerResponse
        {
            public string status { get; set; }
            public string message { get; set; }

            [Newtonsoft.Json.JsonProperty("data")]
            public Dictionary<string, SoftwareStat> SoftwareStats { get; set; }

            public int code { get; set; }
            public long timestamp { get; set; }
        }

        public class SoftwareStat
        {
            public string name { get; set; }
            public int value { get; set; }
        }


        /// <summary>
        /// Each element of the "data" array becomes one LiveData. created_at stays as the raw
        /// string and is not parsed into a date.
        /// </summary>
        public class LiveDataResponse
        {
            public string status { get; set; }
            public string message { get; set; }
            public List<LiveData> data { get; set; }
            public long timestamp { get; set; }
        }

        public class LiveData
        {
            public string country { get; set; }
            public string created_at { get; set; }
            public string type { get; set; }
        }


        /// <summary>
        /// Here "data" is a single object, not a list or a map as in the other stat replies.
        /// </summary>
        public class ActivateResponse
        {
            public string status { get; set; }
            public string message { get; set; }
            public ActivateData data { get; set; }
            public int code { get; set; }
            public long timestamp { get; set; }
        }

        public class ActivateData
        {
            public string activated_at { get; set; }
            public int device_limit { get; set; }
            public int duration { get; set; }
            public string expiry_date { get; set; }
            public string license_key { get; set; }
            public string type { get; set; }
            /// <summary>
            /// devices_count is a string while device_limit is an int, so comparing the two needs a
            /// parse first.
            /// </summary>
            public string devices_count { get; set; }
        }

        /// <summary>
        /// This uses the same SoftwareStat shape as ServerResponse, but as a list, so the order the
        /// server sent is kept.
        /// </summary>
        public class TopResponse
        {
            public string status { get; set; }
            public string message { get; set; }
            public List<SoftwareStat> data { get; set; }
            public long timestamp { get; set; }
        }


        /// <summary>
        /// Holds only status, message and code. A full reply read into it drops every other field,
        /// which suits a quick check of the outcome.
        /// </summary>
        public class LoginLogicHelper
        {
            public string status { get; set; }
            public string message { get; set; }
            public int code { get; set; }

        }

        /// <summary>
        /// user stays null when the reply has no "user" object, so readers of user's fields must
        /// check for null first.
        /// </summary>
        public class LoginResponse
        {
            public string status { get; set; }
            public string message { get; set; }
            public LoginResponseUser user { get; set; }
            public string promo { get; set; }
            public string promo_message { get; set; }
            public long timestamp { get; set; }
            public int code { get; set; }
        }
        public class LoginResponseUser
        {
            public string country { get; set; }
            public string email { get; set; }
            public string name { get; set; }
            public string phone { get; set; }
            public string birthdate { get; set; }
            public string promo_license_key { get; set; }
            public ClientBuild client { get; set; }
            public Devices[] devices { get; set; }
            public Licenses[] licenses { get; set; }

            /// <summary>
            /// The current device and licence arrive apart from the devices and licenses arrays, so
            /// they need not be looked up in those arrays.
            /// </summary>
            public Devices current_device { get; set; }
            public Licenses current_license { get; set; }
        }
        /// <summary>
        /// The JsonProperty names match the property names, so this type writes PascalCase keys
        /// with the nested login fields lifted to the top level.
        /// </summary>
        public class FlatLoginResponse
        {
            // Top-level
            [JsonProperty("status")]
            public string Status { get; set; }

            // Your flattened fields
            [JsonProperty("LoggedIn")]
            public bool LoggedIn { get; set; }

            [JsonProperty("Name")]
            public string Name { get; set; }
            [JsonProperty("Email")]

            public string Email { get; set; }
            [JsonProperty("BirthDate")]
            public string BirthDate { get; set; }
            [JsonProperty("Phone")]
            public string Phone { get; set; }

            [JsonProperty("Country")]
            public string Country { get; set; }

            [JsonProperty("LicenceType")]
            public string LicenceType { get; set; }

            [JsonProperty("LicenceKey")]
            public string LicenceKey { get; set; }

            [JsonProperty("ExpiryDate")]
            public string ExpiryDate { get; set; }
        }


        public class ClientBuild
        {
            public string key_name { get; set; }
        }

        public class Devices
        {
            public string created_at { get; set; }
            public string device_id { get; set; }
            public string last_seen { get; set; }
            public string notes { get; set; }
            public string version { get; set; }
            public string ip { get; set; }
            public string operating_system { get; set; }
            public string computer_name { get; set; }
            public string antivirus { get; set; }
            public string license_key { get; set; } //license key for the device
        }

        public class Licenses
        {
            public string activated_at { get; set; }
            public string created_at { get; set; }
            public string type { get; set; }
            /// <summary>
            /// Here device_limit and device_count are strings, unlike ActivateData's int
            /// device_limit.
            /// </summary>
            public string device_limit { get; set; }
            public string device_count { get; set; }
            public string license_key { get; set; }
            public string expiry_date { get; set; }
            public bool enabled { get; set; } 
            public bool expired { get; set; } 
        }

        /// <summary>
        /// A class that contains information about the inquiring user, device, and current license.
        /// </summary>
        public class UserDeviceLicenceInfo
        {
            /// <summary>
            /// Every property is static, so this class acts as one shared record for the signed-in
            /// user rather than a per-instance object.
            /// </summary>
            public static string Email { get; set; }
            public static string Name { get; set; }
            public static string Phone { get; set; }
            public static string BirthDate { get; set; }
            public static string UserDateRegistered { get; set; }
            public static string LicenceKey { get; set; }
            /// <summary>
            /// VerifySecureToken compares this value with the token's thumbprint claim, so it must
            /// hold the device's id before any token is checked.
            /// </summary>
            public static string DeviceID { get; set; }
            public static string DeviceDateRegistered { get; set; }
            /// <summary>
            /// Kept as text; Validator.isLicenceValid parses it and returns false when it cannot be
            /// parsed.
            /// </summary>
            public static string ExpiryDate { get; set; }
            public static string LicenceStatus { get; set; }
            public static string Access { get; set; }
            public static string DeviceCount { get; set; }
            public static string AllDeviceInfo { get; set; }
            public static string LicenceCount { get; set; }
            public static string AllLicenceInfo { get; set; }
            public static string IP { get; set; }
            public static string version { get; set; }
            public static string notes { get; set; }
            public static string last_seen { get; set; }
            public static string last_seen_service { get; set; }
            /// <summary>
            /// Only Country starts as an empty string; every other property here starts as null.
            /// </summary>
            public static string Country { get; set; } = "";
        }

    }
}
