/*
 * File-system helpers. One deletes aged files from the folder of a given file. The others check
 * that a file exists or can be opened for reading, and report a German error text through an out
 * parameter.
 */
using braraVio.Launcher.Contracts.Services.SystemIO;
using System;
using System.IO;

namespace braraVio.Launcher.Services.SystemIO;

/// <inheritdoc cref="IFileStore"/>
internal class FileStore : IFileStore
{
    /// <inheritdoc/>
    public void DeleteOlderThan(String filePath, Int32 daysToKeep, String searchPattern)
    {
        if (String.IsNullOrWhiteSpace(filePath))
        {
            return;
        }

        // Only the folder of filePath is scanned and searchPattern picks the files there, so
        // filePath itself is deleted only if it matches and is old enough.
        var logDir = Path.GetDirectoryName(filePath);
        if (!Directory.Exists(logDir))
        {
            return;
        }

        // Example: daysToKeep 7 deletes files last written more than seven days before now; 0
        // deletes anything written before this moment.
        var threshold = DateTime.Now.AddDays(-daysToKeep);

        foreach (var file in Directory.GetFiles(logDir, searchPattern))
        {
            try
            {
                var info = new FileInfo(file);
                if (info.LastWriteTime < threshold)
                {
                    // Errors on single files are swallowed so that one locked file does not stop
                    // the rest.
                    File.Delete(file);
                }
            }
            catch
            {
            }
        }
    }

    /// <inheritdoc/>
    public Boolean CanRead(String fileName, out String errorMessage)
    {
        // The return value is ignored; the call only presets errorMessage, which stays as set when
        // the open succeeds and is replaced in the catch when it fails.
        Exists(fileName, out errorMessage);
        try
        {
            // FileShare.Read makes the open fail while another process holds the file open for
            // writing; the handle is closed at once.
            using (File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                return true;
            }
        }
        catch (Exception ex)
        {
            errorMessage = $"Die Datei kann nicht geöffnet werden:\n{ex.Message}";
            return false;
        }
    }

    /// <inheritdoc/>
    public Boolean Exists(String fileName, out String errorMessage)
    {
        errorMessage = null;

        if (String.IsNullOrWhiteSpace(fileName))
        {
            errorMessage = "Kein Dateiname angegeben.";
            return false;
        }

        if (File.Exists(fileName))
        {
            return true;
        }

        errorMessage = $"Die Datei wurde nicht gefunden:\n{fileName}";
        return false;
    }
}
