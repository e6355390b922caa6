using System;
using System.ComponentModel.Composition;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Meldet, wenn sich die Auswahl in der aktiven Ansicht des CRM-Clients ändert; die
    /// Auswahlverfolgung hört darauf.
    /// </summary>
    [Export]
    public sealed class ActiveLayoutSelectionProvider
    {
        public event EventHandler SelectionChanged;
    }
}
