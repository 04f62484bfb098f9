/*
 * Declares the single level-and-message logging call that each logger class here implements.
 */
namespace MibeNix.LogManager
{
    public interface ILogger
    {
        void Log(string level, string message);
    }
}
