using braraVio.Launcher.Contracts.Services.AppEvent;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Security.Principal;

namespace braraVio.Launcher.Services.AppEvent;

/// <inheritdoc cref="IWinProcess"/>
internal sealed class WinProcess : IWinProcess
{
    /// <inheritdoc/>
    public Boolean IsAdministrator
    {
        get
        {
            using var identity = WindowsIdentity.GetCurrent();
            return new WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator);
        }
    }

    /// <inheritdoc/>
    public Boolean StartAsAdministrator(String path, String[] args)
    {
        var startInfo = new ProcessStartInfo(path, String.Join(" ", args.Select(a => $"\"{a}\"")))
        {
            UseShellExecute = true,
            Verb = "runas"
        };

        try
        {
            return Process.Start(startInfo) is not null;
        }
        catch (Win32Exception)
        {
            // the user declined the elevation prompt
            return false;
        }
    }

    /// <summary>
    /// Opens a file or folder with the program the system associates with it; errors are thrown
    /// to the caller. Mono opens no documents by shell execute, so on Unix the desktop's opener
    /// (xdg-open) is started with the path.
    /// </summary>
    public Boolean Start(String path)
    {
        var startInfo = Environment.OSVersion.Platform == PlatformID.Unix
            ? new ProcessStartInfo("xdg-open", $"\"{path}\"") { UseShellExecute = false }
            : new ProcessStartInfo(path) { UseShellExecute = true };
        using var process = Process.Start(startInfo);
        return true;
    }

    /// <summary>
    /// Starts the registered application with the given command line and returns 0 once it is
    /// running; a failed start throws (Win32Exception) to the caller.
    /// </summary>
    public Int32 StartOrgData(String exePath, String arguments)
    {
        using var process = Process.Start(new ProcessStartInfo(exePath, arguments) { UseShellExecute = false });
        return process is null ? 1 : 0;
    }
}
