/*
 * Central user messaging: generic info and error messages plus specific failure notices for
 * missing applications, registry, file access and process start. ApplicationNotFound and
 * FileAccessError return a MessageBoxResult, and RetryFileOpenError returns a bool, so callers can
 * branch on the user's response.
 */
using System;
using System.Windows;

namespace braraVio.Launcher.Contracts.Services.UI;

public interface IUserNotificator
{
    void ShowInfo(string message, string title);
    void ShowError(string message, string title);

    MessageBoxResult ApplicationNotFound(string progId, string searchedPath);
    void RegistryError(string progId, Exception ex);
    MessageBoxResult FileAccessError(string fileName, Exception ex);
    void ProcessStartError(string exePath, string arguments, Exception ex);
    void GeneralError(string context, Exception ex);
    bool RetryFileOpenError(string fileName, Exception ex);

}
