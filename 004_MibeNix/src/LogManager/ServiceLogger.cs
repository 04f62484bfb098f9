/*
 * Implements ILogger; each call goes unchanged to the shared LogFunctions.Log filter.
 */
namespace MibeNix.LogManager
{
    public class ServiceLogger : ILogger
    {
        public void Log(string level, string message) => LogFunctions.Log(level, message);
    }
}
