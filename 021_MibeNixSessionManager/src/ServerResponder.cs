using System.Threading.Tasks;
using Newtonsoft.Json;
using static MibeNix.SessionManager.User;

namespace MibeNix.SessionManager
{
    /// <summary>
    /// Builds the JSON answer that each flow hands back to its caller.
    /// </summary>
    public static class ServerResponder
    {
        public static Task<string> ReplyToServer(string status, string message, int code, object data) =>
            Task.FromResult(JsonConvert.SerializeObject(new { status, message, code, data }));

        /// <summary>
        /// The checks every flow makes on the server's reply, in the same order: no payload, 505,
        /// a stale timestamp, an error status. Returns the answer for the first that fails, or
        /// null when the reply passed them all.
        /// </summary>
        internal static async Task<string> CheckServerReply(string responseString)
        {
            var reply = new ServerResponse();
            if (!string.IsNullOrEmpty(responseString))
                reply = JsonConvert.DeserializeObject<ServerResponse>(responseString);
            if (reply == null)
                return await ReplyToServer("error", "unexpected error", 9100, null);
            if (reply.code == 505)
                return await ReplyToServer("error", "Only Secured connections are allowed", 505, null);
            if (!Validator.IsTimestampValid(reply.timestamp, 60))
                return await ReplyToServer("error", "The payload was too old, possible replay attack mitigated", 9101, null);
            if (reply.status == "error")
                return await ReplyToServer("error", reply.message, reply.code, null);
            return null;
        }
    }
}
