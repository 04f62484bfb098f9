/*
 * Sends verification-code requests and code confirmations to the remote API, for account
 * confirmation, device ownership, password reset, uninstall and protection disabling. SendCode and
 * Verify dispatch on a type string to the specialised methods, or to ProtectionHelper, and handle
 * any other type themselves. Each path builds an anonymous payload, serializes it to JSON without
 * null members, POSTs it to Env.ActiveAPIUrl plus a fixed route and logs the raw reply. Replies
 * are parsed into User.ServerResponse and checked in a fixed order: missing reply, code 505, then,
 * in most paths, timestamp freshness, then status "error". The first check that fails returns an
 * error through ServerResponder.ReplyToServer. On success Verify, VerifyDevice and VerifyCodeOnly
 * go on to LoginHelper.LoginUser, while the password-reset steps return a plain success reply.
 */
using System;
using System.Linq;
using System.Security.Cryptography;
using System.Threading.Tasks;
using MibeNix.Custom;
using MibeNix.DataLib;
using MibeNix.HttpLib;
using MibeNix.LogManager;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using MibeNix.CipherLib;
using static MibeNix.SessionManager.User;

namespace MibeNix.SessionManager
{
    /// <summary>
    /// Holds no state of its own; every method reads the shared values Env.ActiveApiKey,
    /// Env.ActiveAPIUrl, Data.Client and UserDeviceLicenceInfo.DeviceID at call time, so their
    /// current values decide what is sent.
    /// </summary>
    public static class VerifyHelper
    {
        // sends verification code to a user
        public static async Task<string> SendCode(string identifier, string type)
        {
            // sets the correct server endpoint
            if (type == "device")
                // resend asking verification code for a device
                return await SendCodeDevice(identifier);
            else if (type == "reset")
                // resend via forget password
                return await SendCodeReset(identifier);
            else if (type == "uninstall")
                // initial request of uninstaller
                return await SendCodeUninstall(identifier);
            else if (type == "disable")
                return await ProtectionHelper.RequestProtectionDisable();

            // Default case for any type not dispatched above, e.g. "email": the username is nested
            // under identifier with the client, giving JSON shaped like
            // {"identifier":{"username":...,"client":...},"apikey":...}.
            var payload = new
            {
                identifier = new
                {
                    username = identifier,
                    client = Data.Client
                },
                apikey = Env.ActiveApiKey
            };

            // NullValueHandling.Ignore drops null members, so a null client or API key is left out
            // of the JSON entirely rather than sent as null.
            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            // The route is appended directly to Env.ActiveAPIUrl, so that base must end with a
            // separator for the URL to be well formed; the reply body comes back as a string that
            // may be empty.
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/confirmation/resend", json);

            LogFunctions.Log("DEBUG", "Verify SendCode Response from Server", ConsoleColor.White);
            // The raw reply text is written to the log unmodified.
            LogFunctions.Log("DEBUG", responseString, ConsoleColor.White);

            // Starting from a new ServerResponse means an empty reply is not caught by the null
            // check below and goes on to the later checks with default field values; null can
            // still come from DeserializeObject, e.g. when the body is the JSON literal null.
            var ResponseInfo = new User.ServerResponse();
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            // Code 505 is tested before the timestamp, so such a reply gets its own error whatever
            // its age.
            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            // A reply whose timestamp fails Validator.IsTimestampValid with a limit of 60 is
            // rejected with 9101 before its status is looked at.
            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                // Only the two listed messages map to 404; any other error message from the server
                // is forwarded with code 0.
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                else if (ResponseInfo.message == "Invalid token")
                    responsecode = 404;
                // The server's own message text is passed to the caller unchanged.
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // Success carries an empty string as data, while the error replies pass null.
            return await ServerResponder.ReplyToServer("success", "OK", 200, "");
        }

        // forgot password - step 1.5
        public static async Task<string> SendCodeReset(string identifier)
        {
            // Same nested identifier shape as SendCode's default payload; only the route differs.
            var payload = new
            {
                identifier = new
                {
                    username = identifier,
                    client = Data.Client
                },
                apikey = Env.ActiveApiKey
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/passwords/reset", json);

            LogFunctions.Log("DEBUG", "Verify SendCodeReset Response from Server", ConsoleColor.White);
            LogFunctions.Log("DEBUG", responseString, ConsoleColor.White);
            
            User.ServerResponse ResponseInfo = null;   // an empty reply stays null: an unexpected error
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            // Unlike SendCode, no timestamp check sits between the 505 test and this status test,
            // so a reply of any age is accepted here.
            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                else if (ResponseInfo.message == "Invalid token")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            return await ServerResponder.ReplyToServer("success", "OK", 200, "");
        }

        // device validation - ask for code validation to serial number
        public static async Task<string> SendCodeDevice(string identifier)
        {
            // Device payloads are flat: identifier, client, apikey and device_id all sit at the
            // top level, with device_id taken from UserDeviceLicenceInfo.DeviceID.
            var payload = new
            {
                identifier = identifier,
                client = Data.Client,
                apikey = Env.ActiveApiKey,
                device_id = UserDeviceLicenceInfo.DeviceID
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            // SendCodeUninstall posts this same payload to this same route.
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "devices/verify", json);

            LogFunctions.Log("DEBUG", "Verify SendCodeDevice Response from Server", ConsoleColor.White);
            LogFunctions.Log("DEBUG", responseString, ConsoleColor.White);
            
            User.ServerResponse ResponseInfo = null;   // an empty reply stays null: an unexpected error
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            // As in SendCodeReset, no timestamp check is made before this status test.
            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                else if (ResponseInfo.message == "Invalid token")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }


            return await ServerResponder.ReplyToServer("success", "OK", 200, "");
        }


        /// <summary>
        /// Reached from SendCode with type "uninstall"; apart from its log label it builds and
        /// sends exactly what SendCodeDevice sends, and it adds the timestamp check.
        /// </summary>
        public static async Task<string> SendCodeUninstall(string identifier)
        {
            var payload = new
            {
                identifier = identifier,
                client = Data.Client,
                apikey = Env.ActiveApiKey,
                device_id = UserDeviceLicenceInfo.DeviceID
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "devices/verify", json);

            LogFunctions.Log("DEBUG", "Verify SendCodeUninstall Response from Server", ConsoleColor.White);
            LogFunctions.Log("DEBUG", responseString, ConsoleColor.White);
            
            // An empty reply leaves this default object in place, so it reaches the timestamp
            // check instead of the 9100 error.
            var ResponseInfo = new User.ServerResponse();
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                else if (ResponseInfo.message == "Invalid token")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            return await ServerResponder.ReplyToServer("success", "OK", 200, "");
        }

        // verify user email confirmation code and proceed with login
        public static async Task<string> Verify(string username, string password, string code, string lang, string type)
        {
            // The identifier defaults to the device ID and becomes the username only for type
            // "email"; e.g. type "reset" with username "ann" sends the device ID, not "ann", as
            // identifier.username, while "ann" is still saved below as the reset address.
            string identifier = UserDeviceLicenceInfo.DeviceID;
            if (type == "email")
                identifier = username;

            // sets the correct server endpoint
            if (type == "device")
                return await VerifyDevice(username, password, code, lang, type);
            else if (type == "reset_check")
                return await VerifyResetToken(username, password, code, lang, type);
            else if (type == "disable")
                return await ProtectionHelper.SetProtection(false, "1", code);
            else if (type == "uninstall")
                return await VerifyCodeOnly(username, password, code, lang, type);

            // Reached for every type not dispatched above, including "email" and "reset"; the
            // entered code travels at the top level next to the nested identifier.
            var payload = new
            {
                identifier = new
                {
                    username = identifier,
                    client = Data.Client
                },
                apikey = Env.ActiveApiKey,
                code = code
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/confirm", json);

            LogFunctions.Log("INFO", "Verify Response from Server", ConsoleColor.White);
            LogFunctions.Log("INFO", responseString, ConsoleColor.White);

            var ResponseInfo = new User.ServerResponse();
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            // The raw reply is also printed to the console, in addition to the log.
            Console.WriteLine(responseString);
            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                else if (ResponseInfo.message == "Invalid token")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // reset password - returns OK and starts the second-step view
            if (type == "reset")
            {
                // Saved in PririRexData so a later step can use them; no method in this class
                // reads them back.
                PririRexData.verificationcode = code;
                PririRexData.resetemail = username;

                // The reset branch stops here without logging the user in.
                return await ServerResponder.ReplyToServer("success", "OK", 200, "");
            }

            // login/register - returns the full login data
            return await LoginHelper.LoginUser(username, password, lang, "1", "");
        }

        // verify device - confirm ownership of serial number
        public static async Task<string> VerifyDevice(string username, string password, string code, string lang, string type)
        {
            // Same flat shape as SendCodeDevice's payload plus the entered code.
            var payload = new
            {
                apikey = Env.ActiveApiKey,
                device_id = UserDeviceLicenceInfo.DeviceID,
                identifier = username,
                code = code,
                client = Data.Client
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "devices/verify/confirm", json);

            LogFunctions.Log("INFO", "Verify Device Response from Server", ConsoleColor.White);
            LogFunctions.Log("INFO", responseString, ConsoleColor.White);

            var ResponseInfo = new User.ServerResponse();
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            Console.WriteLine(responseString);
            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                // Only "Incorrect code" maps to 404 here; "Invalid token" and every other message
                // get 0.
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // login/register - returns the full login data
            return await LoginHelper.LoginUser(username, password, lang, "1", "");
        }

        // forgot password - continue with step 2
        public static async Task<string> VerifyResetToken(string username, string password, string code, string lang, string type)
        {
            // The code sits inside identifier next to the username, and, unlike the other
            // payloads, no client is sent.
            var payload = new
            {
                identifier = new
                {
                    username = username,
                    code = code
                },
                apikey = Env.ActiveApiKey
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/passwords/check_token", json);

            LogFunctions.Log("DEBUG", "VerifyResetToken Response from Server", ConsoleColor.White);
            LogFunctions.Log("DEBUG", responseString, ConsoleColor.White);
            
            var ResponseInfo = new User.ServerResponse();
            Console.WriteLine(responseString);
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // Success here returns an empty message and null data, where the other success replies
            // pass "OK" or "reset" with an empty string.
            return await ServerResponder.ReplyToServer("success", "", 200, null);
        }

        // forgot password - continue with step 3
        public static async Task<string> VerifyReset(string username, string password, string code)
        {
            // Only the value returned by Hash.ComputeSha256Hash for the new password goes into the
            // payload, as hash; the plain password is not sent.
            var hash = Hash.ComputeSha256Hash(password);

            // Username, client, hash and the code from the earlier step are all nested under
            // identifier.
            var payload = new
            {
                identifier = new
                {
                    username = username,
                    client = Data.Client,
                    hash = hash,
                    code = code
                },
                apikey = Env.ActiveApiKey
            };
            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            // Only a fixed label is logged here; the payload itself is not.
            LogFunctions.Log("DEBUG", "POST Params sent to reset/confirm", ConsoleColor.White);

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "users/passwords/reset/confirm", json);

            LogFunctions.Log("INFO", "Verify Reset Response from Server", ConsoleColor.White);
            LogFunctions.Log("INFO", responseString, ConsoleColor.White);
            
            User.ServerResponse ResponseInfo = null;   // an empty reply stays null: an unexpected error
            Console.WriteLine(responseString);
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            // This step has no timestamp check; the status test follows the 505 test directly.
            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // Success uses the message "reset" instead of "OK".
            return await ServerResponder.ReplyToServer("success", "reset", 200, "");
        }

        // verify a code for this device and proceed with login
        public static async Task<string> VerifyCodeOnly(string username, string password, string code, string lang, string type)
        {
            // Reached from Verify with type "uninstall"; the payload matches VerifyDevice's but is
            // posted to devices/code/confirm.
            var payload = new
            {
                apikey = Env.ActiveApiKey,
                device_id = UserDeviceLicenceInfo.DeviceID,
                identifier = username,
                code = code,
                client = Data.Client
            };

            var json = JsonConvert.SerializeObject(payload,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });

            string responseString;
            responseString = await HttpLoader.HttpPostRequest(Env.ActiveAPIUrl + "devices/code/confirm", json);

            LogFunctions.Log("INFO", "VerifyCodeOnly Response from Server", ConsoleColor.White);
            LogFunctions.Log("INFO", responseString, ConsoleColor.White);
            
            // Default object again: an empty reply skips the 9100 error and is judged by the
            // timestamp check.
            var ResponseInfo = new User.ServerResponse();
            Console.WriteLine(responseString);
            if (!string.IsNullOrEmpty(responseString))
                ResponseInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<ServerResponse>(responseString);

            if (ResponseInfo == null)
                return await ServerResponder.ReplyToServer("error", "unexpected error", 9100, null);

            if (ResponseInfo.code == 505)
                return await ServerResponder.ReplyToServer("error", "Only Secured connections are allowed", 505, null);

            if (!Validator.IsTimestampValid(ResponseInfo.timestamp, 60))
            {
                return await ServerResponder.ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            }

            if (ResponseInfo.status == "error")
            {
                var responsecode = 0;
                // As in VerifyDevice, only "Incorrect code" is turned into 404.
                if (ResponseInfo.message == "Incorrect code")
                    responsecode = 404;
                return await ServerResponder.ReplyToServer("error", ResponseInfo.message, responsecode, null);
            }

            // login/register - returns the full login data
            return await LoginHelper.LoginUser(username, password, lang, "1", "");
        }
    }
}
