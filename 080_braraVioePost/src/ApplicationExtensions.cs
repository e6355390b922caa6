/*
 * Extension guards that throw InvalidOperationException when the caller is on the wrong thread
 * relative to Application.Current's dispatcher. The app argument only enables the call syntax and
 * is never read.
 */
using System;
using System.Windows;

// Ignore Spelling: app

namespace braraVio.ePost;

public static class ApplicationExtensions
{
    public static void AssertDispatcherThread(this Application app)
    {
        // throw exception if current thread is not GUI thread
        if (!Application.Current.Dispatcher.CheckAccess())
        {
            throw new InvalidOperationException("This method must be called on the dispatcher thread.");
        }
    }

    public static void AssertBackgroundThread(this Application app)
    {
        // This is the inverse check: it throws when called on the UI thread.
        if (Application.Current.Dispatcher.CheckAccess())
        {
            throw new InvalidOperationException("This method must not be called on the dispatcher thread.");
        }
    }
}
