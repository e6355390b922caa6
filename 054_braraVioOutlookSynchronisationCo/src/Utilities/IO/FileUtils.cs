using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.IO;

/// <summary>
///     Provides utility methods for file operations.
/// </summary>
public static class FileUtils
{
    /// <summary>
    ///     Writes bytes to a file and renames it if a file with the same name already exists.
    /// </summary>
    /// <param name="path">The path of the file.</param>
    /// <param name="bytes">The bytes to be written.</param>
    public static void WriteAllBytesAndRenameIfNecessary(string path, byte[] bytes)
    {
        // The counter only grows while the current name exists. "a.txt" becomes "a(1).txt", and if
        // that exists, "a(2).txt".
        var counter = 1;

        while (File.Exists(path))
        {
            // A name that already carries a suffix has it rewritten, so the result is never
            // "a(1)(2).txt".
            if (!ContainsCounterSuffix(path))
            {
                var suffix = string.Format("({0})", counter);
                path = AppendCounterSuffix(path, suffix);
            }
            else
            {
                path = ModifyCounterSuffix(path, counter);
            }

            counter++;
        }

        // Between the existence check and this write, another process could create the same file,
        // and the write would overwrite it.
        File.WriteAllBytes(path, bytes);
    }

    /// <summary>
    ///     Copies a file to a target location and renames it if a file with the same name already exists.
    /// </summary>
    /// <param name="source">The path of the source file.</param>
    /// <param name="target">The target path of the file.</param>
    /// <returns>The new full path of the copied file.</returns>
    public static string CopyAndRenameIfNecessary(string source, string target)
    {
        var counter = 1;

        // Uses the same naming rule as WriteAllBytesAndRenameIfNecessary. The returned path is the
        // name that was actually used.
        while (File.Exists(target))
        {
            if (!ContainsCounterSuffix(target))
            {
                var suffix = string.Format("({0})", counter);
                target = AppendCounterSuffix(target, suffix);
            }
            else
            {
                target = ModifyCounterSuffix(target, counter);
            }

            counter++;
        }

        // Without an overwrite flag, File.Copy throws if the target appears after the loop.
        File.Copy(source, target);
        return target;
    }

    /// <summary>
    ///     Checks if a filename contains a counter suffix.
    /// </summary>
    /// <param name="fullname">The full name of the file.</param>
    /// <returns>True if the filename contains a counter suffix, otherwise false.</returns>
    public static bool ContainsCounterSuffix(string fullname)
    {
        var regex = new Regex(ResourcesDecoder.FileCounterSuffixPattern);
        return regex.Match(fullname).Success;
    }

    /// <summary>
    ///     Removes the extension with a dot from a file name.
    /// </summary>
    /// <param name="name">The file name.</param>
    /// <returns>The file name without the extension.</returns>
    private static string RemoveExtensionWithDot(string name)
    {
        // Only the first match of the built pattern is removed.
        var regex = new Regex(SysString.CreateExtensionPattern($".{name.Split('.').Last()}"));
        return regex.Replace(name, string.Empty, 1);
    }

    /// <summary>
    ///     Appends a counter suffix to the target file name.
    /// </summary>
    /// <param name="target">The target file path.</param>
    /// <param name="suffix">The suffix to be appended.</param>
    /// <returns>The file path with the appended suffix.</returns>
    private static string AppendCounterSuffix(string target, string suffix)
    {
        var fi = new FileInfo(target);
        var targetDirectory = fi.DirectoryName;
        var targetName = RemoveExtensionWithDot(fi.Name);
        var targetExt = fi.Extension;
        targetName += suffix;
        // The suffix goes before the extension: "C:\d\a.txt" with "(1)" becomes "C:\d\a(1).txt".
        return Path.Combine(targetDirectory, targetName) + targetExt;
    }

    /// <summary>
    ///     Modifies the counter suffix in a file name.
    /// </summary>
    /// <param name="fullname">The full name of the file.</param>
    /// <param name="counter">The counter value.</param>
    /// <returns>The file name with the modified counter suffix.</returns>
    private static string ModifyCounterSuffix(string fullname, int counter)
    {
        var replacer = new Regex(ResourcesDecoder.FileCounterSuffixPattern);
        var replacement = '(' + counter.ToString() + ')';
        // Only the first match of the suffix pattern in the full path is replaced.
        return replacer.Replace(fullname, replacement, 1);
    }
}
