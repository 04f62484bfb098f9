/*
 * Sends JSON by POST through one shared HttpClient and hands back the response text. Every failure
 * becomes a log line and an empty string.
 */
using MibeNix.LogManager;
using System;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;

namespace MibeNix.HttpLib
{
    public static class HttpLoader
    {
        /// <summary>
        /// Shared by all calls. The 30-second timeout ends a request with an exception, which the
        /// catch turns into "".
        /// </summary>
        private static readonly HttpClient client = new HttpClient { Timeout = TimeSpan.FromSeconds(30) };

        /// <summary>
        /// Posts JSON and returns the reply's body, whatever its status code; "" when no reply
        /// came.
        /// </summary>
        public static async Task<string> HttpPostRequest(string url, string json)
        {
            try
            {
                using (var content = new StringContent(json, Encoding.UTF8, "application/json"))
                using (var response = await client.PostAsync(url, content))
                    return await response.Content.ReadAsStringAsync();
            }
            catch (Exception ex)
            {
                // GetBaseException gives the innermost cause, for example the socket error under
                // an HttpRequestException.
                LogFunctions.Log("ERROR", "HttpPostRequest to " + url + " failed: " + ex.GetBaseException().Message);
                return "";
            }
        }
    }
}
