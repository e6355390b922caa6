using System.IO;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.IO;

/// <summary>
///     Provides utility methods for path operations.
/// </summary>
public static class PathUtils
{
    /// <summary>
    ///     Ensures that a directory exists.
    /// </summary>
    /// <param name="path">The path of the directory.</param>
    public static void EnsureDirectoryExistence(string path)
    {
        // Directory.CreateDirectory also creates any missing parent directories.
        if (!Directory.Exists(path)) Directory.CreateDirectory(path);
    }
}
