using System;
using System.Security;
using System.Net;
using System.Text;
using System.Security.Cryptography;

namespace braraVio.Common.Crypto
{
    public struct PasswordHashInfo
    {
        #region Properties

        public string Hash { get; set; }
        public string Salt { get; set; }

        #endregion
    }

    /// <summary> 
    /// Salted password hashing. 
    /// </summary>
    /// <seealso href="https://msdn.microsoft.com/en-us/library/system.security.cryptography.rfc2898derivebytes(v=vs.110).aspx" />
    public static class PasswordHashProvider
    {
        #region Constants

        private const string _cryptoType = "sha1";

        private const int
            _saltBytes = 24, // Size in bytes of the salt to generate.
            _hashBytes = 32, // Size in bytes of the password hash to generate.
            _pbkdf2Iterations = 16000, // Number of iterations of PBKDF2 hashing algorithm to use.
            _hashSections = 5, // Number of sections in the has strings.
            _hashAlgorithmIndex = 0, // Index of hash algorithm to use.
            _iterationIndex = 1, // Index of pbkdf2 iterations to use.
            _hashSizeIndex = 2, // Index of hash size in bytes.
            _saltIndex = 3, // Index of the salt.
            _pbkdf2Index = 4; // Index of the pbkdf2 to compare with.

        #endregion

        #region Static methods

        /// <summary>  
        /// Computes a salted PBKDF2 hash of given plaintext password  
        /// suitable for storing in a database.  
        /// Each invocation generates a unique output.  
        /// The output can be stored in a character (NChar, NVarchar) database column.  
        /// </summary>  
        public static string CreateHash(SecureString password, bool anonymous = false)
        {
            var hash = CreateHashInfo(password, anonymous);

            return hash.Salt + ":" + hash.Hash;
        }

        /// <summary> 
        /// Computes a <see cref="PasswordHashInfo"/> containing salted PBKDF2 hash of given text  
        /// suitable for storing in a database.   
        /// Each invocation generates a <see cref="PasswordHashInfo"/>.   
        /// The output can be stored in a character (NChar, NVarchar) database column. 
        /// </summary>
        /// <param name="text"></param> 
        /// <param name="anonymous">The anonymous.</param> 
        /// <returns></returns>
        public static string CreateHash(string text, bool anonymous = false)
        {
            var hash = CreateHashInfo(text, anonymous);

            return hash.Salt + ":" + hash.Hash;
        }

        /// <summary>
        /// Creates the hash information.
        /// </summary>
        /// <param name="password">The password.</param>
        /// <param name="anonymous">if set to <c>true</c> [anonymous].</param>
        /// <returns></returns>
        /// <exception cref="System.InvalidOperationException"></exception>
        public static PasswordHashInfo CreateHashInfo(SecureString password, bool anonymous = false)
        {
            var text = new NetworkCredential(string.Empty, password).Password;

            return CreateHashInfo(text, anonymous);
        }

        /// <summary>
        /// Computes a salted PBKDF2 hash of given text    
        /// suitable for storing in a database.    
        /// Each invocation generates a unique output.    
        /// The output can be stored in a character (NChar, NVarchar) database column.    
        /// </summary>  
        /// <param name="text">The text from which to create the hash.</param>  
        /// <param name="anonymous">if set to <c>true</c> [anonymous].</param>
        public static PasswordHashInfo CreateHashInfo(string text, bool anonymous = false)
        {
            // Generate a random salt  
            var salt = new byte[_saltBytes];
            try
            {
                using (var csprng = RandomNumberGenerator.Create())
                {
                    csprng.GetBytes(salt);
                }
            }
            catch (CryptographicException exc)
            {
                throw new InvalidOperationException("Random number generator not available.", exc);
            }
            catch (ArgumentNullException exc)
            {
                throw new InvalidOperationException("Invalid argument given to random number generator.", exc);
            }

            // Hash the text and encode parameters  
            byte[] hash;
            using (var pbkdf2 = new Rfc2898DeriveBytes(text, salt))
            {
                pbkdf2.IterationCount = _pbkdf2Iterations;
                hash = pbkdf2.GetBytes(_hashBytes);
            }

            // Format:
            // hashtype:iterations:hashSize:salt
            // e.g:
            //      sha1:16000:32:FEFAW4AW5TGW4SRG==

            return new PasswordHashInfo
                   {
                       Hash = Convert.ToBase64String(hash),
                       Salt = anonymous
                       ? "*:*:*:" + Convert.ToBase64String(salt)
                       : $"{_cryptoType}:{_pbkdf2Iterations}:{hash.Length}:{Convert.ToBase64String(salt)}"
                   };
        }

        /// <summary> 
        /// Verifies a password against a salted PBKDF2 hash.
        /// </summary>  
        public static bool VerifyPassword(SecureString password, string knownHash)
        {
            var text = new NetworkCredential(string.Empty, password).Password;

            return VerifyPassword(text, knownHash);
        }

        /// <summary> 
        /// Verifies a password against a salted PBKDF2 hash. 
        /// </summary>  
        public static bool VerifyPassword(SecureString password, PasswordHashInfo info)
        {
            var knownHash = info.Salt + ":" + info.Hash;

            return VerifyPassword(password, knownHash);
        }

        /// <summary> 
        /// Verifies a password against a salted PBKDF2 hash. 
        /// </summary>  
        public static bool VerifyPassword(string text, string knownHash)
        {
            // Extract the parameters from the hash  
            char[] delimiter = { ':' };
            var split = knownHash.Split(delimiter);
            if (split.Length != _hashSections)
            {
                throw new InvalidHashException("Fields are missing from the password hash.");
            }

            // We only support PBKDF2 with SHA1  
            var cryptoType = split[_hashAlgorithmIndex];

            if (cryptoType.StartsWith("*"))
            {
                cryptoType = _cryptoType;
            }

            if (cryptoType != _cryptoType)
            {
                throw new InvalidOperationException("Unsupported hash type.");
            }

            int iterations;
            try
            {
                var iteration = split[_iterationIndex];

                iterations = iteration.StartsWith("*") ? _pbkdf2Iterations : int.Parse(iteration);
            }
            catch (ArgumentNullException exc)
            {
                throw new InvalidOperationException("Invalid argument given to Int32.Parse", exc);
            }
            catch (FormatException exc)
            {
                throw new InvalidHashException("Could not parse the iteration count as an integer.", exc);
            }
            catch (OverflowException exc)
            {
                throw new InvalidHashException("The iteration count is too large to be represented.", exc);
            }

            if (iterations < 1)
            {
                throw new InvalidHashException("Invalid number of iterations. Must be >= 1.");
            }

            byte[] salt;
            byte[] hash;

            try
            {
                salt = Convert.FromBase64String(split[_saltIndex]);
            }
            catch (ArgumentNullException exc)
            {
                throw new InvalidOperationException("Invalid argument given to Convert.FromBase64String", exc);
            }
            catch (FormatException exc)
            {
                throw new InvalidHashException("Base64 decoding of salt failed.", exc);
            }

            try
            {
                hash = Convert.FromBase64String(split[_pbkdf2Index]);
            }
            catch (ArgumentNullException exc)
            {
                throw new InvalidOperationException("Invalid argument given to Convert.FromBase64String", exc);
            }
            catch (FormatException exc)
            {
                throw new InvalidHashException("Base64 decoding of pbkdf2 output failed.", exc);
            }

            int storedHashSize;

            try
            {
                var hashSize = split[_hashSizeIndex];
                
                storedHashSize = hashSize.StartsWith("*") ? _hashBytes : int.Parse(hashSize);
            }
            catch (ArgumentNullException exc)
            {
                throw new InvalidOperationException("Invalid argument given to Int32.Parse", exc);
            }
            catch (FormatException exc)
            {
                throw new InvalidHashException("Could not parse the hash size as an integer.", exc);
            }
            catch (OverflowException exc)
            {
                throw new InvalidHashException("The hash size is too large to be represented.", exc);
            }

            if (storedHashSize != hash.Length)
            {
                throw new InvalidHashException("Hash length doesn't match stored hash length.");
            }

            // Compute the hash of the provided password, using the same salt,  
            // iteration count, and hash length  
            byte[] testHash;
            using (var pbkdf2 = new Rfc2898DeriveBytes(text, salt))
            {
                pbkdf2.IterationCount = iterations;
                testHash = pbkdf2.GetBytes(hash.Length);
            }

            // Compare the results  
            return SlowEquals(hash, testHash);
        }

        private static bool SlowEquals(byte[] a, byte[] b)
        {
            var diff = (uint)(a.Length ^ b.Length);
            for (var index = 0; index < a.Length && index < b.Length; index++)
            {
                diff |= (uint)(a[index] ^ b[index]);
            }
            return (diff == 0);
        }

        /// <summary>
        /// Creates a MD5 hash.
        /// </summary>
        /// <param name="value">The string to convert.</param>
        public static string CreateMD5Hash(string value)
        {
            using(var md5Hash = MD5.Create())
            {
                var data = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(value));

                var sBuilder = new StringBuilder();

                foreach(var d in data)
                {
                    sBuilder.Append(d.ToString("x2"));
                }

                return sBuilder.ToString();
            } 
        }
        #endregion
    }
}
