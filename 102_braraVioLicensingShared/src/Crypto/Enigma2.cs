using System;
using System.Security.Cryptography;
using braraVio.Common.Crypto;

namespace braraVio.Shared.Utility.Crypto
{
	/// <summary>
	/// The cipher of the licence checksums and download stamps: TripleDES as <see cref="Enigma"/>,
	/// under a pass phrase of its own.
	/// </summary>
	public static class Enigma2
	{
		private const string _password = "ENIGMA2-PASSWORD-PLACEHOLDER";

		/// <summary>
		/// Decrypts a value that <see cref="Encrypt"/> produced; an empty, non-Base64 or undecryptable value gives an empty string.
		/// </summary>
		public static string Decrypt(string value)
		{
			if (string.IsNullOrEmpty(value))
			{
				return string.Empty;
			}

			try
			{
				return Enigma.Decrypt<TripleDESCryptoServiceProvider>(value, _password);
			}
			catch (FormatException)
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Encrypts the value to Base64.
		/// </summary>
		public static string Encrypt(string value) => Enigma.Encrypt<TripleDESCryptoServiceProvider>(value, _password);
	}
}
