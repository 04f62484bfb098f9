/*
 * Gathers a snapshot of this machine's setup and prints it as a labelled console report, then
 * waits for a key press. Main reads the OS, memory, Windows Update and device ID values itself.
 * While writing the report it calls the helpers for the processor, PowerShell, .NET and the DNS
 * lookup. The helpers share no state and catch nothing, so an exception in any of them ends the
 * run before the rest is printed.
 */
using System;
using ValneLin.PririRex.Common.DeviceIDFunctions;
using ValneLin.PririRex.Culture;

namespace ValneLin.PririRex.DebugTests
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            string OSVersion = new Microsoft.VisualBasic.Devices.ComputerInfo().OSVersion;
            string OSName = new Microsoft.VisualBasic.Devices.ComputerInfo().OSFullName;
            string OSLanguage = CultureInformation.CultureUIName();
            // This is the bitness of Windows itself, not of this process, so a 32-bit build on
            // 64-bit Windows still prints 64.
            string OSArchitecture = Environment.Is64BitOperatingSystem ? "64" : "32";

            decimal totalMemory = new Microsoft.VisualBasic.Devices.ComputerInfo().TotalPhysicalMemory;

            // Bytes are divided three times by 1024 to give GiB and then rounded up; for example,
            // 8,455,716,864 bytes is 7.875 and prints as 8.
            string ramInGB = System.Math.Ceiling(totalMemory / 1024 / 1024 / 1024).ToString();

            // Sysnative maps to the real System32 only when a 32-bit process runs on 64-bit
            // Windows, so wuaueng.dll is read from the 64-bit folder rather than the redirected
            // one. A 64-bit process, or 32-bit Windows, has no Sysnative and reads System32.
            string wuaueng = Environment.GetEnvironmentVariable("windir") + @"\Sysnative\wuaueng.dll";
            if (!System.IO.File.Exists(wuaueng)) wuaueng = Environment.GetEnvironmentVariable("windir") + @"\System32\wuaueng.dll";
            System.Diagnostics.FileVersionInfo fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo(wuaueng);
            string WinUpdateVersion = fvi.FileVersion.ToString();

            string DeviceID = cDeviceID.ReadDeviceID();
            // An empty ID is shown as a placeholder message instead of a blank field.
            if (DeviceID == "")
            {
                DeviceID = "Not yet Generated for this PC";
            }

            Console.WriteLine(string.Format("Windows Operating System:      {0}", (OSName + " (" + OSVersion + ")")));
            Console.WriteLine(string.Format("Operating System Language:     {0}", OSLanguage));
            Console.WriteLine(string.Format("Operating System Arquitecture: {0}", OSArchitecture));
            Console.WriteLine(string.Format("Processor:                     {0}", GetProcessor()));
            Console.WriteLine(string.Format("RAM:                           {0}", (ramInGB + " GB")));
            Console.WriteLine(string.Format("Powershell Version:            {0}", GetPWSVersion()));
            Console.WriteLine(string.Format("Windows Update Version:        {0}", WinUpdateVersion));
            Console.WriteLine(string.Format("NET Framework Version:         {0}", GetNETVersion()));
            Console.WriteLine(string.Format("Dashboard DNS Resolve:         {0}", ConnectDashboard()));
            Console.WriteLine(string.Format("DeviceID:                      {0}", DeviceID));

            Console.ReadKey();
        }
        /// <summary>
        /// Only resolves the fixed host name and returns the first address as text; no connection
        /// is opened.
        /// </summary>
        private static string ConnectDashboard()
        {
            System.Net.IPHostEntry ipHost = System.Net.Dns.GetHostEntry("server-testing.example");
            return ipHost.AddressList[0].ToString();
        }

        private static string GetPWSVersion()
        {
            // The "3" engine key is checked first and used when present; otherwise the version is
            // read from the "1" key.
            if (Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Powershell\\3\\PowerShellEngine") == null)
            {
                return Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Powershell\\1\\PowerShellEngine").GetValue("PowerShellVersion").ToString();
            }
            else
            {
                return Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Powershell\\3\\PowerShellEngine").GetValue("PowerShellVersion").ToString();
            }
        }
        private static string GetNETVersion()
        {
            // Only the v4 Client key is read, so a machine with only older frameworks reports
            // NOT_FOUND.
            if (Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Client") != null)
            {
                return Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Client").GetValue("Version").ToString();
            }
            else
            {
                return "NOT_FOUND";
            }
        }
        private static string GetProcessor()
        {
            using System.Management.ManagementObjectSearcher objSearcher = new System.Management.ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_Processor");
            using System.Management.ManagementObjectCollection results = objSearcher.Get();

            // Returns the name of the first Win32_Processor instance only, so a multi-socket
            // machine shows one entry; an empty result gives NOT_FOUND. The using declarations
            // dispose the searcher and collection on either return.
            foreach (System.Management.ManagementObject item in results)
            {
                return item["Name"].ToString();
            }

            return "NOT_FOUND";
        }
    }
}
