/*
 * Writes leveled log lines to a shared error log file, and optionally to the console, filtering
 * them by a threshold read once from the assembly's config file. The LogType overload and each
 * ILogger class shown here end in the string Log, which prints when debugConsole is on, drops
 * levels past the threshold, then rotates and appends under one lock. GetConfig reports its own
 * failures through Log. DeviceIDIssuesLog is a separate, unfiltered append.
 */
using MibeNix.DataLib;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Reflection;

namespace MibeNix.LogManager
{
    public static class LogFunctions
    {
        /// <summary>
        /// Keeps one caller's rotation from interleaving with another caller's append.
        /// </summary>
        private static readonly object logLock = new object();

        public enum LogType
        {
            ERROR,
            WARNING,
            INFO,
            DEBUG,
        }

        /// <summary>
        /// Enum names match the hierarchy strings exactly, so this overload always passes a
        /// recognised level.
        /// </summary>
        public static void Log(LogType type, string message) => Log(type.ToString(), message);

        /// <summary>
        /// A lower index is more severe; IndexOf is case-sensitive, so "error" gets -1.
        /// </summary>
        private static List<string> LOG_LEVEL_HIERARCHY = new List<string> {
            "ERROR",
            "WARNING",
            "INFO",
            "DEBUG"
        };

        /// <summary>
        /// A missing key or a config failure gives null, which falls back to ERROR.
        /// </summary>
        private static string ERROR_LEVEL_LOGGING = GetLoggerConfiguration("App_ErrorLevelLogging") ?? "ERROR";
        private static string SERVICE_ERROR_LEVEL_LOGGING = GetLoggerConfiguration("Service_ErrorLevelLogging") ?? "ERROR";
        private static string DNSSERVICE_ERROR_LEVEL_LOGGING = GetLoggerConfiguration("DNSService_ErrorLevelLogging") ?? "ERROR";

        /// <summary>
        /// Checked before each append and only when the file is strictly larger, so it can exceed
        /// this by one message.
        /// </summary>
        private const long MaxLogSizeBytes = 10 * 1024 * 1024; // 10 MB
        private const int MaxLogBackups = 3;

        public static string GetLoggerConfiguration(string key)
        {
            return GetConfig(key);
        }

        /// <summary>
        /// Reopens "&lt;assembly path&gt;.config" on every call; a missing key gives null, and a
        /// missing file or parse error is logged and also gives null.
        /// </summary>
        public static string GetConfig(string key)
        {
            try
            {
                Assembly executingAssembly = Assembly.GetExecutingAssembly();
                string fullPath = executingAssembly.Location;
                string fileName = fullPath + ".config";

                if (!File.Exists(fileName))
                {
                    throw new FileNotFoundException("Config file not found at " + fileName);
                }

                ExeConfigurationFileMap fileMap = new ExeConfigurationFileMap
                {
                    ExeConfigFilename = fileName
                };

                Configuration configFile = ConfigurationManager.OpenMappedExeConfiguration(
                    fileMap,
                    ConfigurationUserLevel.None);

                KeyValueConfigurationElement keyValueConfigElement = configFile.AppSettings.Settings[key];
                return keyValueConfigElement?.Value;
            }
            catch (Exception ex)
            {
                // While ERROR_LEVEL_LOGGING is itself being initialised it is still null, so the
                // threshold index is -1 and this message reaches only the console.
                Log("ERROR", "Could not get value from GetConfig for " + key + " - " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Appends a timestamped line with no level filter, rotation or lock; failures go to the
        /// console.
        /// </summary>
        public static void DeviceIDIssuesLog(string message)
        {
            string logTime = string.Format("{0} - {1}", DateTime.Now, message);

            try
            {
                File.AppendAllText(PririRexData.ASDeviceIDErrorLogFile, logTime + Environment.NewLine);
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failed writing to DeviceIDIssuesLog file: " + ex.Message);
            }
        }

        public static void Log(string level, string message, ConsoleColor color = ConsoleColor.White)
        {
            // Printing comes before filtering, so the console shows levels the file drops.
            if (Env.debugConsole)
            {
                Console.ForegroundColor = color;
                Console.WriteLine(string.Format("{0}: [{1}] {2}", DateTime.Now, level, message));
                Console.ResetColor();
            }

            // Unknown strings get -1: an unknown message level always passes, while an unknown
            // threshold drops every known level, e.g. ERROR at 0 > -1.
            int errorLogLevel = LOG_LEVEL_HIERARCHY.IndexOf(ERROR_LEVEL_LOGGING);
            int currentLogLevel = LOG_LEVEL_HIERARCHY.IndexOf(level);

            // With threshold WARNING (1), INFO (2) and DEBUG (3) are dropped.
            if (currentLogLevel > errorLogLevel) return;

            try
            {
                lock (logLock)
                {
                    // Rotating first means the new line lands in the fresh file.
                    RotateLogsIfNeeded(PririRexData.IGErrorLogFile);

                    string logTime = string.Format("{0} [{1}] {2}", DateTime.Now, level, message);

                    try
                    {
                        File.AppendAllText(PririRexData.IGErrorLogFile, logTime + Environment.NewLine);
                    }
                    catch (Exception ex)
                    {
                        Console.WriteLine("Failed writing to log file: " + ex.Message);
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("An error ocurred in Log function: " + ex.Message);
            }
        }

        private static void RotateLogsIfNeeded(string logpath)
        {
            try
            {
                if (File.Exists(logpath) && new FileInfo(logpath).Length > MaxLogSizeBytes)
                {
                    // With three backups: delete .3, shift .2 to .3, .1 to .2, .0 to .1, then move
                    // the live file to .0 and recreate it empty.
                    string lastBackup = string.Format("{0}.{1}", logpath, MaxLogBackups);
                    if (File.Exists(lastBackup))
                        File.Delete(lastBackup);

                    for (int i = MaxLogBackups - 1; i >= 0; i--)
                    {
                        string current = string.Format("{0}.{1}", logpath, i);
                        if (File.Exists(current))
                            File.Move(current, string.Format("{0}.{1}", logpath, i + 1));
                    }

                    File.Move(logpath, logpath + ".0");
                    File.Create(logpath).Close();
                }
            }
            catch (Exception ex)
            {
                // Written to the console, as the other log failures are: Log would rotate again and
                // fail the same way.
                Console.WriteLine("Could not rotate error log: " + ex.Message);
            }
        }
    }
}
