/*
 * Embedded interop copy of Outlook's pane enumeration; its integer values must equal the COM
 * type's values.
 */
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
	[TypeIdentifier("00062fff-0000-0000-c000-000000000046", "Microsoft.Office.Interop.Outlook.OlPane")]
#pragma warning disable CS1591
	public enum OlPane
	{
		olOutlookBar = 1,
		olFolderList = 2,
		olPreview = 3,
		olNavigationPane = 4,
		olToDoBar = 5
	}
}
