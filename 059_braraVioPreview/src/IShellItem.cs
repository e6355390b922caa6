using System;
using System.Runtime.InteropServices;

namespace braraVio.Preview
{
	/// <summary>
	/// The shell's item (shobjidl.h); the preview service only hands it on to a shell preview
	/// handler, so no method of it is declared.
	/// </summary>
	[ComImport, Guid("43826d1e-e718-42ee-bc55-a1e261c37bfe"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IShellItem
	{
	}

	/// <summary>
	/// Initializes a shell preview handler with a shell item (shobjidl.h).
	/// </summary>
	[ComImport, Guid("7F73BE3F-FB79-493C-A6C7-7EE14E245841"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface IInitializeWithItem
	{
		void Initialize(IShellItem psi, uint grfMode);
	}

	/// <summary>
	/// A shell preview handler (shobjidl.h), declared up to the last method the service calls.
	/// </summary>
	[ComImport, Guid("8895b1c6-b41f-4c1c-a562-0d564250836f"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	internal interface IPreviewHandler
	{
		void SetWindow(IntPtr hwnd, ref RECT prc);
		void SetRect(ref RECT prc);
		void DoPreview();
		void Unload();
	}

	[StructLayout(LayoutKind.Sequential)]
	internal struct RECT
	{
		public int Left, Top, Right, Bottom;

		public RECT(System.Drawing.Rectangle r)
		{
			Left = r.Left; Top = r.Top; Right = r.Right; Bottom = r.Bottom;
		}
	}
}
