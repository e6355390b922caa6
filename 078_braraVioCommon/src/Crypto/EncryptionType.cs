namespace braraVio.Common.Crypto;

/// <summary>
/// How stored settings are encrypted (attribute "encryption" of the settings configuration
/// element): not at all, or with <see cref="Enigma"/> (TripleDES).
/// </summary>
public enum EncryptionType
{
    None,
    TripleDES
}
