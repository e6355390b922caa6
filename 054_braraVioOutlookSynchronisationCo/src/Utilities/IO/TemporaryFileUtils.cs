using System;
using System.IO;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.IO;

/// <summary>
///     Provides utility methods for temporary file operations.
/// </summary>
public sealed class TemporaryFileUtils : IDisposable
{
    /// <summary>
    ///     Initializes a new instance of the <see cref="TemporaryFileUtils" /> class.
    /// </summary>
    public TemporaryFileUtils()
    {
        // Path.GetTempFileName creates an empty file on disk straight away.
        CreateTempFile();
    }

    /// <summary>
    ///     Initializes a new instance of the <see cref="TemporaryFileUtils" /> class with specified bytes.
    /// </summary>
    /// <param name="bytes">The bytes to be written to the temporary file.</param>
    public TemporaryFileUtils(byte[] bytes)
    {
        CreateTempFile();

        Write(bytes);
    }

    /// <summary>
    ///     Initializes a new instance of the <see cref="TemporaryFileUtils" /> class with a specified name and bytes.
    /// </summary>
    /// <param name="name">The name of the temporary file.</param>
    /// <param name="bytes">The bytes to be written to the temporary file.</param>
    public TemporaryFileUtils(string name, byte[] bytes)
    {
        // The named file sits directly in the system temp folder. Write replaces any existing file
        // with the same name.
        CreateTempFile(name);

        Write(bytes);
    }

    /// <summary>
    ///     Gets the file information of the temporary file.
    /// </summary>
    public FileInfo Info { get; private set; }

    /// <summary>
    ///     Disposes the temporary file.
    /// </summary>
    void IDisposable.Dispose()
    {
        // Dispose is only reachable through IDisposable, for example in a using block. Info.Exists
        // may be a cached value, so the check can be stale.
        if (Info.Exists) Info.Delete();
    }

    /// <summary>
    ///     Writes to the temporary file from a byte array.
    /// </summary>
    /// <param name="bytes">The byte array to be written from.</param>
    public void Write(byte[] bytes)
    {
        // Recreates the folder in case it was removed after construction.
        if (!Directory.Exists(Info.Directory.FullName)) Directory.CreateDirectory(Info.Directory.FullName);

        File.WriteAllBytes(Info.FullName, bytes);
    }

    /// <summary>
    ///     Deletes the temporary directory.
    /// </summary>
    /// <param name="tempDir">The temporary directory to be deleted.</param>
    public static void DeleteTempDir(string tempDir)
    {
        // Null or empty input is ignored. Otherwise the whole tree is deleted recursively.
        if (!string.IsNullOrEmpty(tempDir)) Directory.Delete(tempDir, true);
    }

    /// <summary>
    ///     Gets the path of a temporary file.
    /// </summary>
    /// <returns>The path of the temporary file.</returns>
    public static string GetTempFile()
    {
        // Each call creates a new random subfolder but not the file itself. The caller owns that
        // folder and should remove it with DeleteTempDir.
        var tempDir = GetTempDirectory();
        var fileName = GetRandomFileName();
        return Path.Combine(tempDir, fileName);
    }

    /// <summary>
    ///     Creates a temporary file with a specified name.
    /// </summary>
    /// <param name="name">The name of the temporary file.</param>
    private void CreateTempFile(string name)
    {
        var tempFile = Path.Combine(Path.GetTempPath(), name);
        Info = new FileInfo(tempFile);
    }

    /// <summary>
    ///     Creates a temporary file with a random name.
    /// </summary>
    private void CreateTempFile()
    {
        var tempFile = Path.GetTempFileName();
        Info = new FileInfo(tempFile);
    }

    /// <summary>
    ///     Gets the path of the temporary directory.
    /// </summary>
    /// <returns>The path of the temporary directory.</returns>
    private static string GetTempDirectory()
    {
        var path = Path.GetTempPath();
        var name = Path.GetRandomFileName();
        var tempDir = Path.Combine(path, name);
        Directory.CreateDirectory(tempDir);

        return tempDir;
    }

    /// <summary>
    ///     Gets a random file name with the extension of .msg.
    /// </summary>
    /// <returns>The random file name.</returns>
    private static string GetRandomFileName()
    {
        return Path.ChangeExtension(Path.GetRandomFileName(), ResourcesDecoder.OutlookMailExtensionWithDot);
    }
}
