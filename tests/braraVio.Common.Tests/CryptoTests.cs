/*
 * Tests PasswordHashProvider and Enigma. A created hash starts with a fixed prefix and accepts
 * only the exact password. A hash cut short throws InvalidHashException. Enigma must decrypt its
 * own output with the same password and must not give back the plain text with another password.
 */
using braraVio.Common.Crypto;

using Xunit;

namespace braraVio.Common.Tests;

public class CryptoTests
{
    [Fact]
    public void PasswordHash_VerifiesRightPasswordAndRefusesWrongOne()
    {
        string hash = PasswordHashProvider.CreateHash("Pa$$w0rd");

        Assert.StartsWith("sha1:16000:32:", hash);
        Assert.True(PasswordHashProvider.VerifyPassword("Pa$$w0rd", hash));
        // Only the case of the first letter differs, so the check is case-sensitive.
        Assert.False(PasswordHashProvider.VerifyPassword("pa$$w0rd", hash));
    }

    [Fact]
    public void VerifyPassword_WithIncompleteHash_Throws()
    {
        // The hash stops after its third part, and that is rejected with InvalidHashException.
        Assert.Throws<InvalidHashException>(() => PasswordHashProvider.VerifyPassword("x", "sha1:16000:32"));
    }

    [Fact]
    public void Enigma_DecryptsWhatItEncrypted()
    {
        string encrypted = Enigma.Encrypt("Hello, World!", "secret");

        // The encrypted text must differ from the input.
        Assert.NotEqual("Hello, World!", encrypted);
        Assert.Equal("Hello, World!", Enigma.Decrypt(encrypted, "secret"));
        // A wrong password fails padding (or yields other text), never the original.
        Assert.NotEqual("Hello, World!", Enigma.Decrypt(encrypted, "other"));
    }
}
