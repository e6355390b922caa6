using System;

namespace braraVio.Common.Contracts.ComponentModel;

/// <summary>Tells a progress display to start or stop, with its header and the expected total.</summary>
public class ProgressControlEventArgs : EventArgs
{
    public ProgressControlEventArgs(ProgressControlAction action, string header = null, int total = 0)
    {
        Action = action;
        Header = header;
        Total = total;
    }

    public ProgressControlAction Action { get; }

    public string Header { get; }

    public int Total { get; }
}
