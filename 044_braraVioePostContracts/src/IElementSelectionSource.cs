using System;
using System.Collections.Generic;

namespace braraVio.ePost.Contracts
{
    /// <summary>
    /// The items that the user selected in the mail client, which the filing offers to file.
    /// </summary>
    public interface IElementSelectionSource
    {
        event EventHandler SelectionChanged;

        IEnumerable<object> SelectedElements { get; }
    }
}
