#pragma warning disable 1591

namespace braraVio.Interop.Launch
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Handler of the component's FileOpenError event; setting <paramref name="pbRetry"/> asks it to
    /// open the file again.
    /// </summary>
    [ComVisible(false)]
    public delegate void LaunchEventsDisp_FileOpenErrorEventHandler(string bstrFileName, int hResult, out bool pbRetry);

    [ComVisible(false)]
    public delegate void LaunchEventsDual_FileOpenErrorEventHandler(string bstrFileName, int hResult, out bool pbRetry);

    /// <summary>
    /// The .NET side of the dispatch event interface, implemented by its event provider: the
    /// providers subscribe through plain add_/remove_ methods, so these are methods, not events.
    /// </summary>
    [ComVisible(false)]
    public interface LaunchEventsDisp_Event
    {
        void add_FileOpenError(LaunchEventsDisp_FileOpenErrorEventHandler handler);

        void remove_FileOpenError(LaunchEventsDisp_FileOpenErrorEventHandler handler);
    }

    /// <summary>
    /// The .NET side of the IUnknown-based event interface.
    /// </summary>
    [ComVisible(false)]
    public interface LaunchEventsDual_Event
    {
        void add_FileOpenError(LaunchEventsDual_FileOpenErrorEventHandler handler);

        void remove_FileOpenError(LaunchEventsDual_FileOpenErrorEventHandler handler);
    }
}

#pragma warning restore 1591
