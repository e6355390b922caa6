/*
 * Holds the old and new value of a global value change; ComponentFactory's events carry its
 * cancellable subclass.
 */
using System;

namespace braraVio.Common.ComponentModel;
public class GlobalValueChangedEventArgs : EventArgs
{
    public object? NewValue { get; }
    public object? OldValue { get; }
    public GlobalValueChangedEventArgs(object? oldValue, object? newValue)
    {
        NewValue = newValue;
        OldValue = oldValue;
    }
}
