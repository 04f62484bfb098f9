/*
 * Names one registry subkey and the value names under it, so readers and writers share the same
 * spelling. Because they are const, the values are copied into each caller at compile time.
 */
using System;

namespace MibeNix.DataLib
{
    public static class RegistryData
    {
        public const String ATCIGRegPath = @"SOFTWARE\ValneLin MibeNix";
        public const String loggedout = "loggedout";
        public const String DeviceID = "DeviceID";
        public const String UserRegistered = "UserRegistered";
        public const String DeviceRegistered = "DeviceRegistered";
    }
}
