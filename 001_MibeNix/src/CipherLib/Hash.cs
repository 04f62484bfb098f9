/*
 * Turns strings, or fresh random bytes, into lowercase hexadecimal digests using SHA-256, SHA-1 or
 * HMAC-SHA256. Each method catches its own exceptions, logs them through LogFunctions and returns
 * an empty string. A caller can therefore detect failure by checking for "", since every
 * successful result is 40 or 64 characters long. No state is shared, and each call creates and
 * disposes its own hash object.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using MibeNix.LogManager;

namespace MibeNix.CipherLib
{
    public static class Hash
    {
        // Generates a nonce
        public static string GenerateNonce()
        {
            try
            {
                using RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider();
                using var sha256 = SHA256.Create();

                // The random bytes are not returned as they are; their SHA-256 digest is, so every
                // nonce is 64 hex characters.
                byte[] byteArray = new byte[32];
                rng.GetBytes(byteArray);
                byte[] hashedNonce = sha256.ComputeHash(byteArray);
                // BitConverter gives uppercase pairs joined by dashes, such as "AB-0F-…". Removing
                // the dashes and lowercasing gives "ab0f…", the same form the x2 loops below
                // produce.
                return BitConverter.ToString(hashedNonce).Replace("-", "").ToLower();
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Could not generate nonce. {ex.Message}");
                return "";
            }
        }

        // Computes SHA256 HASH of a Password
        public static string ComputeSha256Hash(string input)
        {
            try
            {
                using (var sha256Hash = SHA256.Create())
                {
                    // A null input makes GetBytes throw, and the catch turns that into an empty
                    // return.
                    byte[] bytes = sha256Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input));
                    var builder = new System.Text.StringBuilder();
                    foreach (var b in bytes)
                    {
                        // x2 writes each byte as two lowercase hex digits, keeping a leading zero,
                        // so 10 becomes "0a" and a 32-byte digest becomes 64 characters.
                        builder.AppendFormat("{0:x2}", b);
                    }
                    return builder.ToString();
                }
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Could not SHA256 HASH the password. {ex.Message}");
            }
            return "";
        }

        // Computes SHA1 HASH of a Password
        public static string ComputeSha1Hash(string input)
        {
            try
            {
                using (var sha1 = SHA1.Create())
                {
                    byte[] bytes = sha1.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input));
                    var builder = new System.Text.StringBuilder();
                    foreach (var b in bytes)
                    {
                        // SHA-1 yields 20 bytes, so the result is 40 characters.
                        builder.AppendFormat("{0:x2}", b);
                    }
                    return builder.ToString();
                }
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Could not SHA1 HASH the password. {ex.Message}");
            }
            return "";
        }

        public static string ComputeHmacHash(string input, string key)
        {
            try
            {
                // The key is used as its UTF-8 bytes; a null key throws here and lands in the
                // general catch below.
                using (var hmacsha256 = new HMACSHA256(System.Text.Encoding.UTF8.GetBytes(key)))
                {
                    byte[] bytes = hmacsha256.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input));
                    var builder = new System.Text.StringBuilder();
                    foreach (var b in bytes)
                    {
                        builder.AppendFormat("{0:x2}", b);
                    }
                    return builder.ToString();
                }
            }
            catch (CryptographicException ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error in ComputeHmacHash: {ex.Message}");
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error in ComputeHmacHash: {ex.Message}");
            }
            return "";
        }
    }
}
