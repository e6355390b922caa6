using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using braraVio.Common.Diagnostics;


namespace braraVio.Common.Crypto
{
    /// <summary>
    /// Symmetric Encryption helper class.
    /// </summary>
    /// <remarks>
    /// This class implements symmetric encryption based on <see cref="SymmetricAlgorithm"/>, by default TripleDES.
    /// </remarks>
    /// <code title="Example" description="This example shows how to use the Encrypt/Decrypt methods." lang="CS">
    /// var pw = "Pa$$w0rd";
    /// var txt2Encrypt = "Hello, World!";
    ///
    /// var enc = Enigma.Encrypt(txt2Encrypt, pw);
    /// var dec = Enigma.Decrypt(enc, pw);
    ///
    /// Assert.Equal("Hello, World!", dec);
    /// </code>
    public class Enigma
    {
        private static readonly log4net.ILog _logger = Diagnostics.LoggerExtensions.Logger(typeof(Enigma));

        private const int _iterations = 2;
        private const string _salt = "SALT-PLACEHOLDER";
        private const string _vector = "IV__PLACEHOLDER_";

        private static readonly Encoding _encoding = new UTF8Encoding();

        /// <summary>
        /// Decrypt the given string with <see cref="TripleDESCryptoServiceProvider"/>.
        /// </summary>
        /// <param name="value">The text to decrypt.</param>
        /// <param name="password">Optional parameter for passwordphrase. Default is equal to <code>GlobalPassword</code>.</param>
        /// <returns></returns>
        public static string Decrypt(string value, string password = null)
        {
            password ??= GlobalPassword;

            return Decrypt<TripleDESCryptoServiceProvider>(value, password);
        }

        /// <summary>
        /// Decrypt the given string with <see cref="TripleDESCryptoServiceProvider"/>.
        /// </summary>
        /// <param name="value">The text to decrypt.</param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public static string Decrypt(string value, int? userId)
        {
            return Decrypt(value, userId.HasValue ? $"{userId.Value:00000000000000000000}" : GlobalPassword);
        }

        /// <summary>
        /// Decrypt the given string with <typeparamref name="T"/>.
        /// </summary>
        /// <param name="value">The text to decrypt of type <see cref="string"/>.</param>
        /// <param name="password">The password phrase of type <see cref="string"/> is used to derive the key for <typeparamref name="T"/>.</param>
        /// <typeparam name="T">Type parameter which derives off facility <see cref="T:System.Security.Cryptography.SymmetricAlgorithm"/>.</typeparam>
        /// <returns>The decrypted instance of type <see cref="string"/>.</returns>
        public static string Decrypt<T>(string value, string password)
            where T : SymmetricAlgorithm, new()
        {
            var vectorBytes = _encoding.GetBytes(_vector);
            var saltBytes = _encoding.GetBytes(_salt);
            var valueBytes = Convert.FromBase64String(value);

            if (string.IsNullOrEmpty(password))
            {
                password = GlobalPassword;
            }

            byte[] decryptedBytes;
            int decryptedByteCount;
            using (var t = new T())
            {
                var credentials = new Rfc2898DeriveBytes(password, saltBytes, _iterations);
                var keyBytes = credentials.GetBytes(t.KeySize / 8);

                t.Mode = CipherMode.CBC;
                try
                {
                    using (ICryptoTransform decryptor = t.CreateDecryptor(keyBytes, vectorBytes))
                    {
                        using (var memoryStream = new MemoryStream(valueBytes))
                        {
                            using (var cryptoStream = new CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read))
                            {
                                decryptedBytes = new byte[valueBytes.Length];
                                decryptedByteCount = 0;
                                int read;
                                while ((read = cryptoStream.Read(decryptedBytes, decryptedByteCount, decryptedBytes.Length - decryptedByteCount)) > 0)
                                {
                                    decryptedByteCount += read;
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    _logger.Error(ex, "FAILED decrypting a string!");
                    return string.Empty;
                }
                t.Clear();
            }
            var result = Encoding.UTF8.GetString(decryptedBytes, 0, decryptedByteCount);

            return result;
        }

        /// <summary>
        /// Encrypt the given string with <see cref="TripleDESCryptoServiceProvider"/>.
        /// </summary>
        /// <param name="value">The text to encrypt.</param>
        /// <param name="password">Optional parameter for passwordphrase. Default is equal to <code>GlobalPassword</code>.</param>
        /// <returns></returns>
        public static string Encrypt(string value, string password = null)
        {
            password ??= GlobalPassword;

            return Encrypt<TripleDESCryptoServiceProvider>(value, password);
        }

        /// <summary>
        /// Encrypt the given string with <see cref="TripleDESCryptoServiceProvider"/>.
        /// </summary>
        /// <param name="value">The text to encrypt.</param>
        /// <param name="userId"></param>
        /// <returns></returns>
        public static string Encrypt(string value, int? userId)
        {
           
            return Encrypt(value, userId.HasValue ? $"{userId.Value:00000000000000000000}" : GlobalPassword);
        }

        /// <summary>
        /// Encrypt the given string with <typeparamref name="T"/>.
        /// </summary>
        /// <param name="value">The text to encrypt of type <see cref="string"/>.</param>
        /// <param name="password">The password phrase of type <see cref="string"/> is used to derive the key for <typeparamref name="T"/>.</param>
        /// <typeparam name="T">The type parameter which derives off facility <see cref="T:System.Security.Cryptography.SymmetricAlgorithm"/>.</typeparam>
        /// <returns>The encrypted instance of type <see cref="string"/>.</returns>
        public static string Encrypt<T>(string value, string password) where T : SymmetricAlgorithm, new()
        {
            var vectorBytes = _encoding.GetBytes(_vector);
            var saltBytes = _encoding.GetBytes(_salt);
            var valueBytes = _encoding.GetBytes(value);

            if (string.IsNullOrEmpty(password))
            {
                password = GlobalPassword;
            }

            byte[] encrypted;
            using (var t = new T())
            {
                var credentials = new Rfc2898DeriveBytes(password, saltBytes, _iterations);
                var keyBytes = credentials.GetBytes(t.KeySize / 8);

                t.Mode = CipherMode.CBC;

                using (ICryptoTransform encryptor = t.CreateEncryptor(keyBytes, vectorBytes))
                {
                    using (var memoryStream = new MemoryStream())
                    {
                        using (var cryptoStream = new CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write))
                        {
                            cryptoStream.Write(valueBytes, 0, valueBytes.Length);
                            cryptoStream.FlushFinalBlock();
                            encrypted = memoryStream.ToArray();
                        }
                    }
                }
                t.Clear();
            }
            return Convert.ToBase64String(encrypted);
        }

        internal static string GlobalPassword => "GLOBAL-PASSWORD-PLACEHOLDER";
    }
}
