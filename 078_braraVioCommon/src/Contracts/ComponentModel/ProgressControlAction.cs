namespace braraVio.Common.Contracts.ComponentModel;

/// <summary>
/// What a progress display does: start (show, with a header and a total), stop (hide), or run
/// without a known total. The callers' other spellings stand as aliases by meaning.
/// </summary>
public enum ProgressControlAction
{
    Start,
    Stop,
    Opaque,
    Begin = Start,
    Control = Start,
    Init = Start,
    Initialize = Start,
    Reset = Start,
    Show = Start,
    Clear = Stop,
    Close = Stop,
    Dispose = Stop,
    Hide = Stop
}
