using System;

namespace MibeNix.IPC
{
    /// <summary>
    /// Contract for the IPC code's messages at three levels.
    /// </summary>
    public interface ILogger
    {
        void Info(string message);
        void Debug(string message);
        void Error(string message, Exception ex = null);
    }
}
