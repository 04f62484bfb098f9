using MibeNix.DataLib;
using Microsoft.Win32;
using System.Threading.Tasks;

namespace MibeNix.CommonLib
{
    public static class DeviceIdManager
    {
        /// <summary>
        /// The device ID the installer keeps in HKLM, or "" when there is none.
        /// </summary>
        public static Task<string> GetDeviceIdAsync() =>
            Task.Run(() => Regfunctions.GetRegistryValue(RegistryHive.LocalMachine, RegistryData.ATCIGRegPath, RegistryData.DeviceID) ?? "");
    }
}
