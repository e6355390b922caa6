/*
 * Embedded interop delegate for the explorer's parameterless selection-change event, identified to
 * COM by the TypeIdentifier GUID and name.
 */
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
	[TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.ExplorerEvents_10_SelectionChangeEventHandler")]
#pragma warning disable CS1591
	public delegate void ExplorerEvents_10_SelectionChangeEventHandler();
}
