/*
 * Adds a Cancel flag; a changing handler that leaves it set stops ComponentFactory.SetValue.
 */
namespace braraVio.Common.ComponentModel;
public class GlobalValueChangingEventArgs : GlobalValueChangedEventArgs
{
    public bool Cancel { get; set; }
    public GlobalValueChangingEventArgs(object? oldValue, object? newValue) : base(oldValue, newValue)
    {
    }
}
