/*
 * A source of selected Outlook elements. After SetOutlookApplication supplies the interop
 * Application, SelectionChanged signals when SelectedElements should be re-read, and IsActive is a
 * settable switch.
 */
using Microsoft.Office.Interop.Outlook;
using System;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections
{
    public interface IElementSelectionSource
    {
        // Events:---------------

        event EventHandler SelectionChanged;

        // Fields:---------------

        bool IsActive { get; set; }

        IEnumerable<object> SelectedElements { get; }

        // Methods:--------------

        void SetOutlookApplication(Application application);
    }
}
