using System;

namespace braraVio.Common.Contracts.ComponentModel;

/// <summary>The progress of a step: items done of the total.</summary>
public class ProgressEventArgs : EventArgs
{
    public int Current { get; set; }

    public int Total { get; set; }
}
