/*
 * Holds facts about the machine as process-wide static properties. Every one except ComputerName
 * starts empty or zero, so readers see blanks until something assigns them. ComputerName is read
 * once from Environment.MachineName when the class is first used.
 */
using System;

namespace MibeNix.DataLib
{
    public static class ComputerData
    {
        public static string CurrentOS { get; set; } = "";
        public static string CurrentOSWithVersion { get; set; } = "";
        public static string ComputerName { get; set; } = Environment.MachineName;

        public static string InstalledAntivirus { get; set; } = "";
        public static int Pending_Windows_Updates { get; set; } = 0;
        public static int Pending_Software_Updates { get; set; } = 0;
        public static string deviceLanguage { get; set; } = "";

        public static string connectedADDomain { get; set; } = "";
        public static string systemUptime { get; set; } = "";
        public static string systemCPU { get; set; } = "";
        /// <summary>
        /// The byte-style count and the GB string are separate properties that this class does not
        /// keep in step, so updating one leaves the other unchanged.
        /// </summary>
        public static long systemMemory { get; set; } = 0;
        public static string systemMemoryGB { get; set; } = "";
        public static string systemManufacturer { get; set; } = "";
        public static string systemModel { get; set; } = "";
    }
}
