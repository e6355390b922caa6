/*
 * Encrypts a string into Base64 text and decrypts it again with Rijndael using a 256-bit block,
 * CBC and PKCS7 padding. The key is derived per call with Rfc2898DeriveBytes from the Base64 form
 * of the resource string Code and a fresh random salt. Encrypt prepends the 32-byte salt and
 * 32-byte IV to the cipher bytes, and Decrypt splits its input by the same layout. Both methods
 * must therefore agree on Keysize, DerivationIterations and the resource value.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using braraVio.Components.HTMLEMails.Setting.Properties;

namespace braraVio.Components.HTMLEMails.Setting
{
    /// <summary> 
    /// The string cipher class for encryption and decryption.
    /// </summary>
    public static class StringCipher
    {
        /// <summary>
        /// Used in bits for the key and, divided by 8, as the 32-byte width of the salt and IV
        /// slices; changing it changes the stored layout.
        /// </summary>
        private const int Keysize = 256;
        /// <summary>
        /// Text encrypted with one iteration count only decrypts with the same count.
        /// </summary>
        private const int DerivationIterations = 1000;

        /// <summary>
        /// Encrypt a PlainText string.
        /// </summary>
        /// <param name="plainText"></param>
        /// <returns>CipherText string value</returns>
        public static string Encrypt(string plainText)
        {
            // A new salt and IV per call make two encryptions of the same text differ.
            var saltStringBytes = Generate256BitsOfRandomEntropy();
            var ivStringBytes = Generate256BitsOfRandomEntropy();
            var plainTextBytes = Encoding.UTF8.GetBytes(plainText);
            using (var password = new Rfc2898DeriveBytes(
                Convert.ToBase64String(Encoding.UTF8.GetBytes(Resources.Code)), 
                saltStringBytes, DerivationIterations))
            {
                var keyBytes = password.GetBytes(Keysize / 8);
                using (var symmetricKey = new RijndaelManaged())
                {
                    // A 256-bit block needs a 32-byte IV, which matches the random IV.
                    symmetricKey.BlockSize = 256;
                    symmetricKey.Mode = CipherMode.CBC;
                    symmetricKey.Padding = PaddingMode.PKCS7;
                    using (var encryptor = symmetricKey.CreateEncryptor(keyBytes, ivStringBytes))
                    {
                        using (var memoryStream = new MemoryStream())
                        {
                            using (var cryptoStream = new CryptoStream(memoryStream, encryptor, 
                                      CryptoStreamMode.Write))
                            {
                                cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
                                // FlushFinalBlock writes the padded last block before memoryStream
                                // is read.
                                cryptoStream.FlushFinalBlock();

                                // For a 5-byte plain text, padding gives one 32-byte block, so 32
                                // + 32 + 32 = 96 bytes, which Base64 turns into 128 characters.
                                var cipherTextBytes = saltStringBytes.ToArray()
                                   .Concat(ivStringBytes.ToArray())
                                   .Concat(memoryStream.ToArray())
                                   .ToArray();

                                memoryStream.Close();
                                cryptoStream.Close();

                                return Convert.ToBase64String(cipherTextBytes);
                            }
                        }
                    }
                }
            }
        }

        /// <summary> 
        /// Decrypt a CipherText string.
        /// </summary>
        /// <param name="cipherText"></param>
        /// <returns>PlainText string value</returns>
        public static string Decrypt(string cipherText)
        {
            // Shorter inputs, such as "abc", are returned unchanged without decoding.
            if (cipherText.Count() < 8)
                return cipherText;

            var cipherTextBytesWithSaltAndIv = Convert.FromBase64String(cipherText);
            // Bytes 0 to 31 are the salt, 32 to 63 the IV, and the rest the cipher bytes.
            var saltStringBytes = cipherTextBytesWithSaltAndIv.Take(Keysize / 8).ToArray();
            var ivStringBytes = cipherTextBytesWithSaltAndIv.Skip(Keysize / 8).Take(Keysize / 8).ToArray();
            var cipherTextBytes = cipherTextBytesWithSaltAndIv.Skip((Keysize / 8) * 2).Take(cipherTextBytesWithSaltAndIv.Length - ((Keysize / 8) * 2)).ToArray();

            using (var password = new Rfc2898DeriveBytes(
                Convert.ToBase64String(Encoding.UTF8.GetBytes(Resources.Code)),
                saltStringBytes, DerivationIterations))
            {
                var keyBytes = password.GetBytes(Keysize / 8);
                using (var symmetricKey = new RijndaelManaged())
                {
                    symmetricKey.BlockSize = 256;
                    symmetricKey.Mode = CipherMode.CBC;
                    symmetricKey.Padding = PaddingMode.PKCS7;
                    using (var decryptor = symmetricKey.CreateDecryptor(keyBytes, ivStringBytes))
                    {
                        using (var memoryStream = new MemoryStream(cipherTextBytes))
                        {
                            using (var cryptoStream = new CryptoStream(memoryStream, decryptor, 
                                       CryptoStreamMode.Read))
                            {
                                // The plain text after padding removal is shorter than the cipher
                                // bytes, so this buffer is large enough; the count returned by
                                // Read trims it when decoding.
                                var plainTextBytes = new byte[cipherTextBytes.Length];
                                var decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, 
                                    plainTextBytes.Length);

                                memoryStream.Close();
                                cryptoStream.Close();

                                return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount);
                            }
                        }
                    }
                }
            }
        }

        private static byte[] Generate256BitsOfRandomEntropy()
        {
            // 32 bytes from the cryptographic random generator, used for both salt and IV.
            var randomBytes = new byte[32];
            using (var rngCsp = new RNGCryptoServiceProvider())
                rngCsp.GetBytes(randomBytes);

            return randomBytes;
        }
    }
}
