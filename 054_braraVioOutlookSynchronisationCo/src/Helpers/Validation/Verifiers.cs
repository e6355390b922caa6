using System.IO;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Validation;

/// <summary>
///     Provides static methods for verifying various conditions.
/// </summary>
public static class Verifiers
{
    /// <summary>
    ///     Verifies the existence of a file at the specified path.
    /// </summary>
    /// <param name="path">The path of the file to be verified.</param>
    /// <exception cref="FileNotFoundException">Thrown when the file at the specified path does not exist.</exception>
    public static void VerifyFileExistence(string path)
    {
        // The missing path is included in the exception message.
        if (!File.Exists(path)) throw new FileNotFoundException($"File not found. ({path})");
    }
}
