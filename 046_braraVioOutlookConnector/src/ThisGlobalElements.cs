/*
 * Defines the form-region collection types for this add-in. ThisFormRegionCollection wraps a list
 * of form regions. Indexed by an explorer or inspector, it asks Globals.ThisAddIn for that
 * window's regions and returns them as a WindowFormRegionCollection.
 */
using System.Collections.Generic;
using System.Diagnostics;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Outlook;

namespace braraVio.Outlook.Connector
{
    [System.Diagnostics.DebuggerNonUserCode]
    internal sealed class ThisFormRegionCollection : Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    {
        public ThisFormRegionCollection(System.Collections.Generic.IList<Microsoft.Office.Tools.Outlook.IFormRegion> list) : 
              base(list)
        {
        }
        /// <summary>
        /// The cast throws InvalidCastException if GetFormRegions returns a non-null object of
        /// another type.
        /// </summary>
        internal WindowFormRegionCollection this[Explorer explorer] => (WindowFormRegionCollection)Globals.ThisAddIn.GetFormRegions(explorer, typeof(WindowFormRegionCollection));
        internal WindowFormRegionCollection this[Inspector inspector] => (WindowFormRegionCollection)Globals.ThisAddIn.GetFormRegions(inspector, typeof(WindowFormRegionCollection));
    }
    [System.Diagnostics.DebuggerNonUserCode]
    internal sealed class WindowFormRegionCollection : Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    {
        public WindowFormRegionCollection(System.Collections.Generic.IList<Microsoft.Office.Tools.Outlook.IFormRegion> list) : 
              base(list)
        {
        }
    }
}
