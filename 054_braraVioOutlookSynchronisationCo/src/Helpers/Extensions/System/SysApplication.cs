using System;
using System.Windows;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

/// <summary>
///     System extension methods for the Application class.
/// </summary>
public static class SysApplication
{
    /// <summary>
    ///     Asserts that the method is being invoked on the dispatcher thread.
    /// </summary>
    /// <param name="app">The current application.</param>
    /// <exception cref="InvalidOperationException">Thrown if the method is not called on the dispatcher thread.</exception>
    public static void AssertDispatcherThread(this Application app)
    {
        // This checks the current application's dispatcher, not the app argument, and throws if
        // Application.Current is null.
        if (!Application.Current.Dispatcher.CheckAccess())
        {
            throw new InvalidOperationException("This method must be called on the dispatcher thread.");
        }
    }

    /// <summary>
    ///     Asserts that the method is not being invoked on the dispatcher thread.
    /// </summary>
    /// <param name="app">The current application.</param>
    /// <exception cref="InvalidOperationException">Thrown if the method is called on the dispatcher thread.</exception>
    public static void AssertBackgroundThread(this Application app)
    {
        // The inverse check: calling from the dispatcher thread throws.
        if (Application.Current.Dispatcher.CheckAccess())
        {
            throw new InvalidOperationException("This method must not be called on the dispatcher thread.");
        }
    }
}
