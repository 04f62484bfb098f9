/*
 * Shared UI, notification and session state, kept as mutable static flags and fields with no
 * locking around reads or writes.
 */
using System;
using System.IO;

namespace MibeNix.DataLib
{
    public static class InitializedForms
    {
        /// <summary>
        /// Starts true. fallbackError below is a string code starting at "0", not a number.
        /// </summary>
        public static bool infallbackHtml { get; set; } = true;
        public static string fallbackError { get; set; } = "0";

        public static bool isTrayIconInit { get; set; } = false;
        public static bool frmMainMinimized { get; set; } = false;

        public static bool disableToastNotifications { get; set; } = false;
        public static bool disablePopups { get; set; } = false;

        public static bool lastSoundSetting { get; set; } = false;

        public static bool disableSound { get; set; } = false;

        public static bool hasAdminRights { get; set; } = false;

        public static bool snoozeMessages { get; set; } = false;

        public static long lastPing { get; set; } = 0;
        /// <summary>
        /// This and the two email members below are public fields rather than properties.
        /// </summary>
        public static string lastSystemScanLog = "";

        /// <summary>
        /// Computed once at type initialization under the roaming AppData folder. Only the path is
        /// built here and no file is created. The useBackEmailFile switch below starts false and is
        /// independent of it.
        /// </summary>
        public static string backupEmailFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "client_email.txt");

        public static Boolean useBackEmailFile = false;

    }
}
