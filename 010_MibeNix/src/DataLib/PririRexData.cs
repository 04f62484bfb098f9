/*
 * Gathers fixed file system locations, registry names and shared mutable session state. The
 * readonly paths are built once during static initialization from special folders and the temp
 * folder, so they reflect the user running the process at that time. Settings and language files
 * sit under the per-user data folder. Logs go under the temp folder. Install folders sit under the
 * 32-bit Program Files path, with current and previous subfolders. The pingResponse slot starts as
 * an empty PingResponse, not null, so its Device stays null until it is replaced.
 */
using System;
using System.IO;

namespace MibeNix.DataLib
{
    public static class PririRexData
    {
        public static readonly string tempPath = Path.GetTempPath();
        public static readonly string ASDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ValneLin PririRex");
        public static readonly string ASCommonDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ValneLin PririRex");
        public static readonly string ASInstallFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "ValneLin", "ValneLin PririRex", "current");
        public static readonly string ASPreviousInstallFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "ValneLin", "ValneLin PririRex", "previous");
        public static readonly string ASMainFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "ValneLin", "ValneLin PririRex");
        /// <summary>
        /// These depend on tempPath above. Static initializers run in textual order, so moving
        /// tempPath below them would pass null to Path.Combine and throw.
        /// </summary>
        public static readonly string ASDeviceIDErrorLogFile = Path.Combine(tempPath, "Pririrex.DeviceId.log");
        public static readonly string IGErrorLogFile = Path.Combine(tempPath, "Pririrex.log");
        public static readonly string IGUpdaterLogFile = Path.Combine(tempPath, "Pririrex.Updater.log");
        public static readonly string DNSServiceLogFile = Path.Combine(tempPath, "Pririrex.dns.log");
        /// <summary>
        /// Like the line below, this depends on ASDataFolder being declared earlier in the class.
        /// </summary>
        public static readonly string settingsFilePath = Path.Combine(ASDataFolder, "settings.json");
        public static readonly string langFilePath = Path.Combine(ASDataFolder, "lang.info");
        public static readonly string ServiceName = "PririRex.Service";
        public static readonly string protFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "ValneLin", "ValneLin PririRex", "lib.xml");

        /// <summary>
        /// This path is relative to a hive, and which hive is used is decided wherever the key is
        /// opened.
        /// </summary>
        public static string regkey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run";
        public static string regvaluename = "ValneLin PririRex";
        /// <summary>
        /// Element 0 of the command-line arguments is the program path. IGexeDirectory, by
        /// contrast, is the app domain base directory, which need not be the folder of ASExePath.
        /// </summary>
        public static readonly string ASExePath = Environment.GetCommandLineArgs()[0];
        public static readonly string IGexeDirectory = AppDomain.CurrentDomain.BaseDirectory;
        public static string IGversion { get; set; } = "";
        public static string verificationcode { get; set; } = "";
        public static string resetemail { get; set; } = "";
        public static readonly string CEFBrowserProcess = "CefSharp.BrowserSubprocess.exe";
        public static bool useNetworkTimestamp { get; set; } = false;
        public static bool stopServiceOnExit { get; set; } = false;
        public static string checkEmail { get; set; } = "";
        public static bool dwChecked { get; set; } = false;
        public static string dwLastResult { get; set; } = "";
        public static string DefaultLicenceKey { get; set; } = "00000000-0000-0000-0000-000000000000";
        public static string PromoLicenceKey { get; set; } = "";
        public static bool triggerpromo { get; set; } = false;
        public static PingResponse pingResponse { get; set; } = new PingResponse();
    }
}
