/*
 * Sets clipboard text through an interface so callers do not touch the clipboard directly.
 */
namespace braraVio.Launcher.Contracts.Services.SystemIO;

public interface IClipboardClient
{
    void SetText(string text);
}
