using System;

namespace braraVio.Shared.Windows
{
    /// <summary>
    /// The buttons of a MessageBoxWindow. The XAML triggers compare the text form of a combination
    /// ("Ok, Cancel", "Yes, No", "Cancel, Yes, No"), which lists the flags by ascending value.
    /// </summary>
    [Flags]
    public enum MessageBoxWindowButton
    {
        Ok = 1,
        Cancel = 2,
        Yes = 4,
        No = 8
    }
}
