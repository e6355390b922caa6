using System;
using System.Reflection;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

/// <summary>
///     System extension methods for the <see cref="Assembly" /> class.
/// </summary>
public static class SysAssembly
{
    /// <summary>
    ///     Retrieves an absolute <see cref="Uri" /> for a given path within the assembly.
    /// </summary>
    /// <param name="assembly">The current assembly.</param>
    /// <param name="path">The path to retrieve.</param>
    /// <returns>An absolute <see cref="Uri" /> for the specified path.</returns>
    public static Uri GetAbsolutePath(this Assembly assembly, string path)
    {
        // Builds a WPF pack URI. The path must begin with "/", as in "/Views/X.xaml".
        return new Uri($"pack://application:,,,/{assembly.GetName().Name};component{path}", UriKind.Absolute);
    }

    /// <summary>
    ///     Retrieves a relative <see cref="Uri" /> for a given path within the assembly.
    /// </summary>
    /// <param name="assembly">The current assembly.</param>
    /// <param name="path">The path to retrieve.</param>
    /// <returns>A relative <see cref="Uri" /> for the specified path.</returns>
    public static Uri GetRelativePath(this Assembly assembly, string path)
    {
        // This is the relative form of the pack URI. Path should begin with "/".
        return new Uri($"/{assembly.GetName().Name};component{path}", UriKind.Relative);
    }
}
