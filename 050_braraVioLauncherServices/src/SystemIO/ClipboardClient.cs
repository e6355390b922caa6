/*
 * Places the given text on the Windows clipboard through WPF's static Clipboard class.
 */
using braraVio.Launcher.Contracts.Services.SystemIO;
using System;
using System.Windows;

namespace braraVio.Launcher.Services.SystemIO;

/// <inheritdoc cref="IClipboardClient"/>
internal sealed class ClipboardClient : IClipboardClient
{
    /// <inheritdoc/>
    public void SetText(String text)
    {
        Clipboard.SetText(text);
    }
}
