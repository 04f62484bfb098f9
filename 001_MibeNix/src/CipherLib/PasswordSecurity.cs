using BCrypt.Net;
using MibeNix.LogManager;
using System;
using System.Security.Cryptography;
using System.Text;

namespace MibeNix.CipherLib
{
    /// <summary>
    /// DPAPI encryption tied to the current user (the JSON structure to the local machine), plus
    /// BCrypt hashing. Every method logs failures and returns null, "" or false instead of throwing.
    /// </summary>
    public static class PasswordSecurity
    {
        /// <summary>
        /// Each option selects its own entropy, so data must be decrypted with the same option that
        /// encrypted it.
        /// </summary>
        public enum EntropyOption // Determines what entropy to be used when API is Encrypting/Decrypting
        {
            LoginEntropy,
            PwdManagerEntropy,
            SecureFolderEntropy,
            ForJSONStructure,
        }

        public static string? GetEntropy(EntropyOption option)
        {
            switch (option)
            {
                case EntropyOption.LoginEntropy:
                    return "<LOGIN_ENTROPY>";
                case EntropyOption.PwdManagerEntropy:
                    return "<PWD_MANAGER_ENTROPY>";
                case EntropyOption.SecureFolderEntropy:
                    return "<SECURE_FOLDER_ENTROPY>";
                case EntropyOption.ForJSONStructure:
                    return "<JSON_STRUCTURE_ENTROPY>";
                default:
                    // An undefined enum value throws. In the callers below, this ends in their
                    // catch blocks.
                    throw new ArgumentOutOfRangeException(nameof(option), option, null);
            }
        }

        static DataProtectionScope Scope(EntropyOption option) =>
            option == EntropyOption.ForJSONStructure ? DataProtectionScope.LocalMachine : DataProtectionScope.CurrentUser;

        // Prepared functions
        // Encrypts a plain text
        public static string? EncryptPassword(string password, EntropyOption entropyOption)
        {
            try
            {
                // Converting passwords to byte streams
                string? entropy = GetEntropy(entropyOption);
                // UTF-16 (Encoding.Unicode) is used, and DecryptPassword must decode with the same
                // encoding.
                byte[] byteOfPassword = Encoding.Unicode.GetBytes(password);

                // gets the entropy and converts it to bytes
                byte[] byteEntropy = Encoding.Unicode.GetBytes(entropy);

                // Secrets are bound to the user who stored them; only the JSON structure, which the
                // service reads after the download wrote it, is readable by any account on this
                // machine. Another machine can decrypt neither.
                byte[] encrypted = ProtectedData.Protect(byteOfPassword, byteEntropy, Scope(entropyOption));

                // Base64 lets the ciphertext be stored as text. DecryptPassword reverses this
                // first.
                return Convert.ToBase64String(encrypted);
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error encrypting password: {ex.Message}");
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                // Log inner exception if it exists
                if (ex.InnerException != null)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                }

                return null;
            }

        }

        // Decrypts plain text
        public static string? DecryptPassword(string encryptedPassword, EntropyOption entropyOption)
        {
            try
            {
                // Gets the entropy and converts it to bytes
                string? entropy = GetEntropy(entropyOption);
                // Input that is not valid Base64 throws here, and the method returns null.
                byte[] encryptedBytes = Convert.FromBase64String(encryptedPassword);
                byte[] entropyBytes = Encoding.Unicode.GetBytes(entropy);
                
                // Decrypts the user input and converts it back to a normal string
                byte[] decryptedBytes = ProtectedData.Unprotect(encryptedBytes, entropyBytes, Scope(entropyOption));
                return Encoding.Unicode.GetString(decryptedBytes);
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error decrypting password: {ex.Message}");
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                // Log inner exception if it exists
                if (ex.InnerException != null)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                }

                return null;
            }

        }

        // Hashes the plain text
        public static string HashPassword(string password)
        {
            try
            {
                // The library's default work factor is used, and a random salt is stored inside
                // the returned string.
                return BCrypt.Net.BCrypt.HashPassword(password);
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error hashing password: {ex.Message}");
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                // Log inner exception if it exists
                if (ex.InnerException != null)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                }

                return "";
            }

        }

        // Verifies if plain text is hashed
        public static bool VerifyHash(string password, string alreadyHashed)
        {
            try
            {
                // The password is pre-hashed with SHA384 (enhanced mode) before the check. Hashes
                // from HashPassword above are not made this way, so they do not verify here.
                return BCrypt.Net.BCrypt.Verify(password, alreadyHashed, false, BCrypt.Net.HashType.SHA384);
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error verifying hash: {ex.Message}");
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                // Log inner exception if it exists
                if (ex.InnerException != null)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                }

                // An error and a wrong password both return false, so callers cannot tell them
                // apart.
                return false;
            }

        }

    }
}
