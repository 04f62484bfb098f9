/*
 * Implements ILogger by passing level and message unchanged to LogFunctions.Log.
 */
namespace MibeNix.LogManager
{

    public class Logger : ILogger
    {
        public void Log(string level, string message) => LogFunctions.Log(level, message);
    }
}
