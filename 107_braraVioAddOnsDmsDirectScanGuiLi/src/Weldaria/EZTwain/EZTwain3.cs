// Stand-in for the DllImport half of the EZTwain 3 wrapper (Weldaria/Dosadi EZTwain.net), whose
// helper half is EZTwain3Inc.cs: the declarations of the native Eztwain3.dll functions that this part
// and the helper call, and nothing more. The native library is not part of the repo; the scan
// control uses it only when an Eztwain3.dll sits beside its assembly, else it says so and scans
// through GdPicture.
using System;
using System.Runtime.InteropServices;

namespace Weldaria.EZTwain
{
	public abstract partial class EZTwain
	{
		/// <summary>
		/// Every declaration below names this file. Windows looks the library up only on the first
		/// call of one of its functions, so a missing library or entry point throws
		/// DllNotFoundException or EntryNotFoundException then, not when the class loads.
		/// </summary>
		private const string EzTwainDll = "Eztwain3.dll";

		/// <summary>
		/// CharSet.Ansi marshals the managed string as a single-byte string in the system ANSI code
		/// page, so characters outside that code page are lost; the same holds for every Ansi
		/// declaration here.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_ApplicationLicense", CharSet = CharSet.Ansi)]
		public static extern void ApplicationLicense(string licensee, int key);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_LogFile")]
		public static extern void LogFile(int flag);

		/// <summary>
		/// With no MarshalAs attribute, a bool result is read as a four-byte Win32 BOOL, and any
		/// non-zero value becomes true.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SetPixelType")]
		public static extern bool SetPixelType(int pixelType);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SetBitDepth")]
		public static extern bool SetBitDepth(int bits);

		/// <summary>
		/// Unlike the bool setters around it, this returns an int, so the native result reaches the
		/// caller unchanged instead of being reduced to true or false.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_EnableDuplex")]
		public static extern int EnableDuplex(bool enable);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SetHideUI")]
		public static extern void SetHideUI(bool hide);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_OpenSource", CharSet = CharSet.Ansi)]
		public static extern bool OpenSource(string sourceName);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SetXferCount")]
		public static extern bool SetXferCount(int count);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SetMultiTransfer")]
		public static extern void SetMultiTransfer(bool multiTransfer);

		/// <summary>
		/// The window handle goes across as a raw IntPtr. The returned IntPtr points to native
		/// memory that the garbage collector does not track, so it stays allocated until native
		/// code frees it.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_Acquire")]
		public static extern IntPtr Acquire(IntPtr hwndApp);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_IsDone")]
		public static extern bool IsDone();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_CloseSource")]
		public static extern bool CloseSource();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_LastErrorCode")]
		public static extern int LastErrorCode();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_ReportLastError", CharSet = CharSet.Ansi)]
		public static extern void ReportLastError(string message);

		[DllImport(EzTwainDll, EntryPoint = "DIB_Free")]
		public static extern void DIB_Free(IntPtr hdib);

		[DllImport(EzTwainDll, EntryPoint = "DIB_Size")]
		public static extern int DIB_Size(IntPtr hdib);

		/// <summary>
		/// The array reaches native code as a pointer to its first element, so maxBytes must not
		/// exceed buffer.Length. In DIB_LoadFromBuffer, bytes is likewise the count read from the
		/// start of buffer.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "DIB_WriteToBuffer")]
		public static extern int DIB_WriteToBuffer(IntPtr hdib, int fileFormat, byte[] buffer, int maxBytes);

		[DllImport(EzTwainDll, EntryPoint = "DIB_LoadFromBuffer")]
		public static extern IntPtr DIB_LoadFromBuffer(byte[] buffer, int bytes);

		/// <summary>
		/// The private functions from here on hand back a raw IntPtr, which the marshaller neither
		/// converts nor frees. Only members of this partial class can call them, and those members
		/// must turn the pointer into a managed value.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_SourceName")]
		private static extern IntPtr SourceNamePtr();

		[DllImport(EzTwainDll, EntryPoint = "DIB_PrinterName")]
		private static extern IntPtr DIB_PrinterNamePtr(int index);

		/// <summary>
		/// CharSet.Ansi here governs only the string that is passed in; the result still comes back
		/// as a bare pointer.
		/// </summary>
		[DllImport(EzTwainDll, EntryPoint = "TWAIN_ExtensionFromFormat", CharSet = CharSet.Ansi)]
		private static extern IntPtr ExtensionFromFormatPtr(int fileFormat, string defaultExtension);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_TiffTagAscii", CharSet = CharSet.Ansi)]
		private static extern IntPtr TiffTagAsciiPtr(string fileName, int page, int tag);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_LastOutputFile")]
		private static extern IntPtr LastOutputFilePtr();

		[DllImport(EzTwainDll, EntryPoint = "UPLOAD_Response")]
		private static extern IntPtr UPLOAD_ResponsePtr();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_LastErrorText")]
		private static extern IntPtr LastErrorTextPtr();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_NextSourceName")]
		private static extern IntPtr NextSourceNamePtr();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_DefaultSourceName")]
		private static extern IntPtr DefaultSourceNamePtr();

		[DllImport(EzTwainDll, EntryPoint = "BARCODE_EngineName")]
		private static extern IntPtr BARCODE_EngineNamePtr(int engine);

		[DllImport(EzTwainDll, EntryPoint = "BARCODE_TypeName")]
		private static extern IntPtr BARCODE_TypeNamePtr(int type);

		[DllImport(EzTwainDll, EntryPoint = "BARCODE_Text")]
		private static extern IntPtr BARCODE_TextPtr(int index);

		[DllImport(EzTwainDll, EntryPoint = "OCR_EngineName")]
		private static extern IntPtr OCR_EngineNamePtr(int engine);

		[DllImport(EzTwainDll, EntryPoint = "OCR_Text")]
		private static extern IntPtr OCR_TextPtr();

		[DllImport(EzTwainDll, EntryPoint = "CONTAINER_StringValue")]
		private static extern IntPtr CONTAINER_StringValuePtr(int hcon, int index);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_ExtendedInfoString")]
		private static extern IntPtr ExtendedInfoStringPtr(int code, int index);

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_BuildName")]
		private static extern IntPtr BuildNamePtr();

		[DllImport(EzTwainDll, EntryPoint = "TWAIN_LogFileName")]
		private static extern IntPtr LogFileNamePtr();
	}
}
