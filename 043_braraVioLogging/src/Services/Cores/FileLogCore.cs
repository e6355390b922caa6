using braraVio.Logging.Contracts.Models.Config;
using System;
using System.IO;
using System.Text;

namespace braraVio.Logging.Services.Cores;

/// <summary>Appends log lines to the file that <see cref="ILogFileOptions"/> names.</summary>
internal class FileLogCore(ILogFileOptions options)
{
    // One lock for the process: several containers (the PDF tool builds two) write the same file.
    private static readonly object Sync = new();

    public ILogFileOptions Options => options;

    public void Write(string line)
    {
        if (!options.Enabled || string.IsNullOrWhiteSpace(options.Path))
            return;

        lock (Sync)
        {
            try
            {
                var directory = Path.GetDirectoryName(options.Path);
                if (!string.IsNullOrEmpty(directory))
                    Directory.CreateDirectory(directory);

                File.AppendAllText(options.Path, line + Environment.NewLine, Encoding.UTF8);
            }
            catch (Exception ex) when (ex is IOException or UnauthorizedAccessException)
            {
                // A log file that cannot be written must not stop the program that logs.
            }
        }
    }
}
