using System;
using System.Windows;
using System.Reflection;

namespace braraVio.ePost;

public static class Pack
{
    /// <summary>
    /// Create pack uri with absolute path
    /// </summary>
    /// <param name="path"></param>
    /// <returns></returns>
    public static Uri GetAbsolutePath(Assembly assembly, string path)
    {
        // Uses the short assembly name. The path must begin with "/", for example "/Images/a.gif".
        string pth = String.Format("pack://application:,,,/{0};component{1}", assembly.GetName().Name, path);
        return new Uri(pth, UriKind.Absolute);
    }

    /// <summary>
    /// Same format as GetAbsolutePath, without the pack scheme and authority, for relative URIs.
    /// </summary>
    public static Uri GetRelativePath(Assembly assembly, string path)
    {
        string pth = String.Format("/{0};component{1}", assembly.GetName().Name, path);
        return new Uri(pth, UriKind.Relative);
    }

}
