/*
 * Wraps one shared JavaScriptSerializer, with no length cap and a 64-level nesting limit, behind
 * generic Serialize and Deserialize calls used for pipe messages.
 */
using System.Web.Script.Serialization;

namespace MibeNix.Update.IPC
{
    internal static class JsonHelper
    {
        private static readonly JavaScriptSerializer _ser = new JavaScriptSerializer
        {
            MaxJsonLength = int.MaxValue,
            RecursionLimit = 64
        };

        public static string Serialize<T>(T obj) => _ser.Serialize(obj);
        public static T Deserialize<T>(string json) => _ser.Deserialize<T>(json);
    }
}
