using System;
using System.Runtime.InteropServices;  // for Marshal
using System.Drawing;                  // for Bitmap

namespace Weldaria.EZTwain
{
	/// <summary>
	/// EZTwain.net 3
	/// </summary>
	public abstract partial class EZTwain
	{
		//***********************************************************
		// C# wrapper functions; these functions convert from
		// Intptr (unmanaged heap) objects to true C# managed heap objects.
		//***********************************************************

		/// <summary>
		/// Perform conversion from unmanaged "C language" Bitmap format to 
		/// a managed C# image object.
		/// </summary>
		/// <param name="hdib"></param>
		/// <returns></returns>
		public static Image DIB_ToImage (IntPtr hdib)
		{
			// Returns null when hdib is IntPtr.Zero; callers must check for null before using the
			// image.
			Image image = null;
			if (hdib != IntPtr.Zero)
			{
				// The buffer is 100 bytes larger than DIB_Size, so the written file format has
				// room beyond the raw DIB data.
				byte [] buffer = new byte[DIB_Size(hdib)+100];
				DIB_WriteToBuffer(hdib, 2, buffer, buffer.Length);

				// The stream is created read-only and is never disposed here. The decoded image
				// may depend on it, which is why a clone is taken below.
				System.IO.MemoryStream mem = new System.IO.MemoryStream(buffer, false);
				Image img = Image.FromStream(mem);

				// Clone produces an image that no longer depends on the memory stream, so the
				// original can be disposed at once.
				image = (Image)img.Clone();
				img.Dispose();
			}
			return image;			
		}

		/// <summary>
		/// Create a 'C language' Bitmap image from a Stream object.
		/// </summary>
		/// <param name="stream"></param>
		/// <returns></returns>
		public static IntPtr DIB_FromStream(System.IO.Stream stream)
		{
			IntPtr hCon = IntPtr.Zero;
			// This assumes the stream is seekable and positioned at its start. Only a single Read
			// is made, so a stream that returns fewer bytes leaves the tail of the buffer zeroed.
			byte[] buffer = new byte[stream.Length];
			stream.Read(buffer, 0, buffer.Length);
			hCon = DIB_LoadFromBuffer(buffer, buffer.Length);
			return hCon;
		}

		/// <summary>
		/// Create a 'C language' Bitmap Image from a Bitmap object.
		/// </summary>
		/// <param name="image"></param>
		/// <returns></returns>
		public static IntPtr DIB_FromImage(Image image)
		{
			System.IO.MemoryStream ms = new System.IO.MemoryStream();
			// The image is saved as BMP so DIB_LoadFromBuffer receives a bitmap file layout.
			image.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
			// Rewinds the stream, because Save leaves the position at the end and DIB_FromStream
			// reads from the current position.
			ms.Seek(0, System.IO.SeekOrigin.Begin);
			return DIB_FromStream(ms);
		}

		public static string SourceName()
		{
			// The native side returns a pointer to an ANSI string; Marshal copies it into a
			// managed string. A null pointer yields null.
			return Marshal.PtrToStringAnsi(SourceNamePtr());
		}

		public static string DIB_PrinterName(int i)
		{
			return Marshal.PtrToStringAnsi(DIB_PrinterNamePtr(i));
		}

		public static string ExtensionFromFormat(int nFF, string sDefExt)
		{
			return Marshal.PtrToStringAnsi(ExtensionFromFormatPtr(nFF, sDefExt));
		}

		public static string TiffTagAscii(string sFilename,
											int nPage,
											int nTag)
		{
			return Marshal.PtrToStringAnsi(TiffTagAsciiPtr(sFilename, nPage, nTag));
		}

		public static string LastOutputFile()
		{
			return Marshal.PtrToStringAnsi(LastOutputFilePtr());
		}

		public static string UPLOAD_Response()
		{
			return Marshal.PtrToStringAnsi(UPLOAD_ResponsePtr());
		}

		public static string LastErrorText()
		{
			return Marshal.PtrToStringAnsi(LastErrorTextPtr());
		}

		public static string NextSourceName()
		{
			return Marshal.PtrToStringAnsi(NextSourceNamePtr());
		}

		public static string DefaultSourceName()
		{
			return Marshal.PtrToStringAnsi(DefaultSourceNamePtr());
		}

		public static string BARCODE_EngineName(int nEngine)
		{
			return Marshal.PtrToStringAnsi(BARCODE_EngineNamePtr(nEngine));
		}

		public static string BARCODE_TypeName(int nType)
		{
			return Marshal.PtrToStringAnsi(BARCODE_TypeNamePtr(nType));
		}

		public static string BARCODE_Text(int n)
		{
			return Marshal.PtrToStringAnsi(BARCODE_TextPtr(n));
		}
 
		public static string OCR_EngineName(int nEngine)
		{
			return Marshal.PtrToStringAnsi(OCR_EngineNamePtr(nEngine));
		}

		public static string OCR_Text()
		{
			return Marshal.PtrToStringAnsi(OCR_TextPtr());
		}

		public static string CONTAINER_StringValue(int hcon, 
			                                         int n)
		{
			return Marshal.PtrToStringAnsi(CONTAINER_StringValuePtr(hcon, n));
		}

		public static string ExtendedInfoString(int eiCode,
			                                      int n)
		{
			return Marshal.PtrToStringAnsi(ExtendedInfoStringPtr(eiCode, n));
		}

		public static string BuildName()
		{
			return Marshal.PtrToStringAnsi(BuildNamePtr());
		}

		public static string LogFileName()
		{
			return Marshal.PtrToStringAnsi(LogFileNamePtr());
		}
	} // end class EZTwain
} // end namespace Weldaria.EZTwain
