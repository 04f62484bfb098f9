/*
 * Builds an RSA public-key object from PEM text. CreateRsaProviderFromPublicKey strips the header,
 * footer and line breaks, Base64-decodes the rest and hands the bytes to DecodeX509PublicKey. That
 * method walks the bytes strictly in order, checking each expected marker and length prefix, and
 * imports only the modulus and exponent. Any mismatch or read failure is logged and yields null
 * instead of an exception, so callers must check the result.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using MibeNix.LogManager;

namespace MibeNix.CipherLib
{
    internal static class RsaHelper
    {
        /// <summary>
        /// Returns null when the input is null, is not valid Base64 after stripping, or does not
        /// fit the layout the decoder accepts. The returned object is not disposed here, so the
        /// caller owns it.
        /// </summary>
        public static RSA? CreateRsaProviderFromPublicKey(string publicKeyString)
        {
            // Remove PEM formatting
            try
            {
                // Only these exact header and footer lines are removed. Any other PEM label keeps
                // its dashes, and those make the Base64 decode below throw.
                var pemKey = publicKeyString.Replace("-----BEGIN PUBLIC KEY-----", "")
                                .Replace("-----END PUBLIC KEY-----", "")
                                .Replace("\r", "").Replace("\n", "");

                byte[] x509Key = System.Convert.FromBase64String(pemKey);
                // Decode the X509 public key into its components
                return DecodeX509PublicKey(x509Key);
            }
            catch (Exception ex)
            {
                LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error creating RSA provider from public key: {ex.Message}");
                LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Stack Trace: {ex.StackTrace}");

                // Log inner exception if it exists
                if (ex.InnerException != null)
                {
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception: {ex.InnerException.Message}");
                    LogFunctions.Log(LogFunctions.LogType.DEBUG, $"Inner Exception Stack Trace: {ex.InnerException.StackTrace}");
                }

                return null; // Return null or handle the error as appropriate for your use case
            }
        }

        private static RSACryptoServiceProvider? DecodeX509PublicKey(byte[] x509Key)
        {
            // Expected OID sequence to be skipped in the X509 key
            byte[] oidSequence = new byte[]
            {
                0x30, 0x0d, 0x06, 0x09, 0x2a, 0x86, 0x48, 0x86, 0xf7,
                0x0d, 0x01, 0x01, 0x01, 0x05, 0x00
            };

            using (MemoryStream memoryStream = new MemoryStream(x509Key))
            {
                using (BinaryReader binaryReader = new BinaryReader(memoryStream))
                {
                    // A too-short array makes ReadUInt16 or ReadByte throw EndOfStreamException,
                    // which the catch turns into null. ReadBytes instead returns fewer bytes
                    // without throwing.
                    try
                    {
                        // Preliminary checks and reading the fixed sequence
                        ushort firstWord = binaryReader.ReadUInt16();
                        // ReadUInt16 is little-endian, so 0x8130 means the stream held 0x30 then
                        // 0x81. The first accepted form is followed by one length byte and the
                        // second by two; both are skipped without being checked.
                        switch (firstWord)
                        {
                            case 0x8130:
                                binaryReader.ReadByte();
                                break;
                            case 0x8230:
                                binaryReader.ReadInt16();
                                break;
                            default:
                                LogFunctions.Log(LogFunctions.LogType.ERROR, "Invalid X509 key format.");
                                return null;
                        }

                        // Validate the OID sequence
                        byte[] seqOid = binaryReader.ReadBytes(15);
                        // With fewer than fifteen bytes left, the array read here is shorter and
                        // fails the length check instead of throwing.
                        if (!CompareBytearrays(seqOid, oidSequence))
                        {
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "X509 key OID sequence does not match.");
                            return null;
                        }

                        // Read the following bits in the sequence
                        firstWord = binaryReader.ReadUInt16();
                        // The same pattern repeats for the next wrapper, with one or two length
                        // bytes skipped.
                        if (firstWord == 0x8103) binaryReader.ReadByte(); // Data read as little endian order
                        else if (firstWord == 0x8203) binaryReader.ReadInt16();
                        else
                        {
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "Invalid X509 key format after OID sequence.");
                            return null;
                        }

                        // Exactly one zero byte must follow, or the key is rejected.
                        if (binaryReader.ReadByte() != 0x00)
                        {
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "Unexpected byte value in X509 key.");
                            return null;
                        }

                        // Check format and read the modulus
                        firstWord = binaryReader.ReadUInt16();
                        if (firstWord == 0x8130) binaryReader.ReadByte();
                        else if (firstWord == 0x8230) binaryReader.ReadInt16();
                        else
                        {
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "Invalid format in X509 key modulus.");
                            return null;
                        }

                        // Read and calculate the modulus
                        firstWord = binaryReader.ReadUInt16();
                        byte lowByte = 0x00;
                        byte highByte = 0x00;

                        // The modulus length comes as one byte after the first marker, or as two
                        // bytes, high then low, after the second.
                        if (firstWord == 0x8102) lowByte = binaryReader.ReadByte();
                        else if (firstWord == 0x8202)
                        {
                            highByte = binaryReader.ReadByte();
                            lowByte = binaryReader.ReadByte();
                        }
                        else
                        {
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "Invalid format in X509 key exponent.");
                            return null;
                        }

                        // The bytes are ordered low first for BitConverter on a little-endian
                        // machine. High 0x01 with low 0x01 gives 257, and a single byte 0x81 gives
                        // 129.
                        byte[] modulusSizeArray = new byte[4] { lowByte, highByte, 0x00, 0x00 };
                        int modulusSize = BitConverter.ToInt32(modulusSizeArray, 0);

                        // Skip leading zero bytes if present
                        if (binaryReader.ReadByte() == 0x00)
                        {
                            // Reached when the peeked byte was zero. This read plus the step back
                            // below nets to skipping just that zero, and the length drops by one,
                            // for example from 257 to 256.
                            binaryReader.ReadByte();
                            modulusSize--;
                        }
                        // When the peeked byte was not zero, this step back undoes the peek, so
                        // the modulus starts at that byte with its full length.
                        binaryReader.BaseStream.Seek(-1, SeekOrigin.Current);

                        // Read the modulus
                        byte[] modulus = binaryReader.ReadBytes(modulusSize);

                        // Read and validate the exponent
                        if (binaryReader.ReadByte() != 0x02)
                        {
                            // The byte after the modulus must be 0x02, or the key is rejected.
                            LogFunctions.Log(LogFunctions.LogType.ERROR, "Invalid modulus format in X509 key.");
                            return null;
                        }

                        // The exponent length is a single byte, and no bytes after the exponent
                        // are examined.
                        int exponentSize = binaryReader.ReadByte();
                        byte[] exponent = binaryReader.ReadBytes(exponentSize);

                        // Create new RSA key using the decoded values
                        RSACryptoServiceProvider rsaProvider = new RSACryptoServiceProvider();

                        // Only the public parts are set, so the provider holds no private key.
                        RSAParameters parameters = new RSAParameters()
                        {
                            Modulus = modulus,
                            Exponent = exponent
                        };

                        rsaProvider.ImportParameters(parameters);

                        return rsaProvider;
                    }
                    catch (Exception ex)
                    {
                        LogFunctions.Log(LogFunctions.LogType.ERROR, $"Error decoding X509 public key: {ex.Message}");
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
            }
        }

        // Utility to compare two byte arrays
        private static bool CompareBytearrays(byte[] a, byte[] b)
        {
            // Arrays of different lengths never match. Otherwise bytes are compared in order, and
            // the first difference returns false.
            if (a.Length != b.Length)
                return false;
            int index = 0;
            foreach (byte element in a)
            {
                if (element != b[index])
                    return false;
                index++;
            }
            return true;
        }
    }
}
