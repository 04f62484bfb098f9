/*
 * Wraps Windows registry reads and writes in static helpers that open a base key for a hive and
 * view, open or create a subkey, act on it, and dispose both handles through using declarations.
 * Exceptions are caught and written through LogFunctions.Log instead of being rethrown, so callers
 * see only a false, null or empty result and cannot tell a missing key from a failure. Most
 * helpers take a RegistryHive and fix or default the view to 64-bit, while GetRegValuesFromKey
 * takes the hive as text. The class holds no fields, so calls share no state and need no order.
 */
namespace MibeNix.CommonLib;

using System;
using System.Collections.Generic;
using Microsoft.Win32;
using MibeNix.LogManager;



public static class Regfunctions
{

    /// <summary>
    /// Builds one string per named value, joining name, data, hive text, key path and view with
    /// "||". For example, value "Path" holding "C:\x" under HKLM key "Software\A" in the 64-bit
    /// view gives "Path||C:\x||HKLM||Software\A||Registry64".
    /// </summary>
    public static string[] GetRegValuesFromKey(string sHive, string sKey, RegistryView is64)
    {
        var registryValues = new List<string>();

        // Any hive text other than exactly "HKLM", such as "hklm" or "HKCR", maps to CurrentUser,
        // yet each output entry still carries the original text.
        var hive = (sHive == "HKLM") ? RegistryHive.LocalMachine : RegistryHive.CurrentUser;

        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, is64);
            using var key = baseKey.OpenSubKey(sKey);
            // A missing key returns an empty array without logging.
            if (key == null) return Array.Empty<string>();

            foreach (var valueName in key.GetValueNames())
            {
                // Skips the unnamed default value, whose name comes back as an empty string.
                if (string.IsNullOrEmpty(valueName)) continue;

                // Get the value
                string? valueData = key.GetValue(valueName)?.ToString() ?? "NULL";

                // Format output
                registryValues.Add($"{valueName}||{valueData}||{sHive}||{sKey}||{is64}");
            }
        }
        catch (System.Security.SecurityException ex)
        {
            LogFunctions.Log("ERROR", $"GetRegValuesFromKey Access denied to registry key: {sKey}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (ObjectDisposedException ex)
        {
            LogFunctions.Log("ERROR", $"GetRegValuesFromKey Registry key already closed: {sKey}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (Exception ex)
        {
            LogFunctions.Log("ERROR", $"GetRegValuesFromKey Unexpected error accessing registry key: {sKey}. Error: {ex.Message}", ConsoleColor.White);
        }

        // After a caught exception, the entries gathered before it are still returned.
        return registryValues.ToArray();
    }
    /// <summary>
    /// Always checks the 64-bit view. A key that exists but cannot be opened for reading is logged
    /// and reported as false.
    /// </summary>
    public static bool IsKeyExisting(RegistryHive hive, string path)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, RegistryView.Registry64);
            using var key = baseKey.OpenSubKey(path);
            return key != null;  // Returns true if the registry key exists, false if not
        }
        catch (System.Security.SecurityException ex)
        {
            LogFunctions.Log("ERROR", $"IsKeyExisting Access denied to registry key: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (ObjectDisposedException ex)
        {
            LogFunctions.Log("ERROR", $"IsKeyExisting Registry key already closed: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (Exception ex)
        {
            LogFunctions.Log("ERROR", $"IsKeyExisting Unexpected error accessing registry key: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        return false;
    }
    /// <summary>
    /// CreateSubKey also opens a key that already exists, so true means the key is present
    /// afterwards, not that it was newly made.
    /// </summary>
    public static bool createKey(RegistryHive hive, string path)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, RegistryView.Registry64);
            using var key = baseKey.CreateSubKey(path);  // Create the key if it doesn’t exist
            if (key != null)
            {
                return true;
            }
            else
            {
                LogFunctions.Log("ERROR", "Failed to create or open registry key '" + path + "'.", ConsoleColor.White);
                return false;
            }
        }
        catch (Exception ex)
        {
            // Entries from this path carry the IsKeyExisting prefix in the log.
            LogFunctions.Log("ERROR", $"IsKeyExisting Unexpected error accessing registry key: {path}. Error: {ex.Message}", ConsoleColor.White);
            return false;
        }
    }
    public static bool IsValueExisting(RegistryHive hive, string path, string valueName)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, RegistryView.Registry64);
            using var key = baseKey.OpenSubKey(path);
            // The short-circuit keeps GetValue from being called on a missing key. GetValue
            // returns null for an absent value.
            return key != null && key.GetValue(valueName) != null;  // Returns true if the value exists
        }
        catch (System.Security.SecurityException ex)
        {
            LogFunctions.Log("ERROR", $"IsValueExisting Access denied to registry key: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (ObjectDisposedException ex)
        {
            LogFunctions.Log("ERROR", $"IsValueExisting Registry key already closed: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        catch (Exception ex)
        {
            LogFunctions.Log("ERROR", $"IsValueExisting Unexpected error accessing registry key: {path}. Error: {ex.Message}", ConsoleColor.White);
        }
        return false;
    }
    /// <summary>
    /// False means only that the key is missing or an exception was caught. A missing value in an
    /// existing key still yields true, because throwOnMissingValue is false.
    /// </summary>
    public static bool DeleteRegistryValue(RegistryHive hive, string keyPath, string valueName, RegistryView regView = RegistryView.Registry64)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, regView);
            // DeleteValue needs the writable handle. A read-only handle would make it throw.
            using var key = baseKey.OpenSubKey(keyPath, true);  // Open key with write access
            if (key == null)
            {
                LogFunctions.Log("INFO", "The registry key " + keyPath + " does not exist, so " + valueName + " does not need to be deleted.", ConsoleColor.White);
                return false;
            }
            key.DeleteValue(valueName, throwOnMissingValue: false);
        }
        catch (Exception ex)
        {
            LogFunctions.Log("DEBUG",$"Failed to delete registry value '{valueName}' in '{keyPath}'. Error: {ex.Message}", ConsoleColor.White);
            return false;
        }
        return true;
    }
    public static bool AddRegistryValue(RegistryHive hive, string keyPath, string valueName, object valueData, RegistryView regView = RegistryView.Registry64)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, regView);
            // CreateSubKey makes any missing path segments, so the value can be written under a
            // key that did not exist before.
            using var key = baseKey.CreateSubKey(keyPath, true);  // Ensures key exists
            // The registry kind follows the .NET type of valueData: an int is stored as DWORD, a
            // string as String and a string[] as MultiString.
            key.SetValue(valueName, valueData);
            return true;
        }
        catch (Exception ex)
        {
            LogFunctions.Log("DEBUG",$"Error in AddRegistryValue: {ex.Message}", ConsoleColor.White);
            return false;
        }
    }
    /// <summary>
    /// Null stands for a missing key, a missing value or a caught error, each logged at its own
    /// level.
    /// </summary>
    public static string? GetRegistryValue(RegistryHive hive, string keyPath, string valueName, RegistryView regView = RegistryView.Registry64)
    {
        try
        {
            using var baseKey = RegistryKey.OpenBaseKey(hive, regView);
            using var key = baseKey.OpenSubKey(keyPath);  // Open key in read mode
            if (key == null)
            {
                LogFunctions.Log("INFO", $"Registry key '{keyPath}' does not exist.", ConsoleColor.White);
                return null;
            }

            object? value = key.GetValue(valueName, null);
            if (value == null)
            {
                LogFunctions.Log("DEBUG",$"Registry value {valueName} does not exist.", ConsoleColor.White);
                return null;
            }
            // Array-typed data such as MultiString or Binary yields its type name, for example
            // "System.String[]", not its contents.
            return value.ToString();
        }
        catch (Exception ex)
        {
            LogFunctions.Log("INFO",$"Error in GetRegistryValue: {ex.Message}", ConsoleColor.White);
            return null;
        }
    }
}
