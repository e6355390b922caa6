using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;

namespace braraVio.Preview
{
	/// <summary>
	/// Finds the preview handler for a document by its extension and shows the document with it on
	/// the target's surface: a handler of this program (PreviewHandlers) takes the document as a
	/// stream or as a file; otherwise the handler that the shell has registered for the extension
	/// takes it as a shell item. One handler is shown at a time.
	/// </summary>
	public sealed class PreviewService
	{
		// The shell's registry key of an extension's preview handler (IPreviewHandler).
		private const string ShellPreviewHandlerKey = @"\shellex\{8895b1c6-b41f-4c1c-a562-0d564250836f}";

		private readonly IPreviewTarget _target;
		private object _current;

		public PreviewService(IPreviewTarget target)
		{
			_target = target;
			_target.SizeChanged += OnTargetSizeChanged;
		}

		public Dictionary<string, PreviewHandlerInfo> PreviewHandlers { get; } = new Dictionary<string, PreviewHandlerInfo>(StringComparer.OrdinalIgnoreCase);

		public bool CanPreview(string filename)
		{
			PreviewHandlerInfo info;
			return TryFindInfo(filename, out info);
		}

		public bool TryFindInfo(string filename, out PreviewHandlerInfo info)
		{
			var extension = filename.ExtractExtension();
			if (PreviewHandlers.TryGetValue(extension, out info))
				return true;

			using (var key = Registry.ClassesRoot.OpenSubKey("." + extension + ShellPreviewHandlerKey))
			{
				Guid clsid;
				if (key?.GetValue(null) is string value && Guid.TryParse(value, out clsid))
				{
					info = new PreviewHandlerInfo { Name = value, Guid = clsid };
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// A shell handler takes a shell item; a handler of this program that reads files takes the
		/// file; every other document goes as a stream.
		/// </summary>
		public PreviewKind GetSupportedPreviewKind(string filename)
		{
			PreviewHandlerInfo info;
			if (!TryFindInfo(filename, out info))
				return PreviewKind.Unknown;
			if (info.Type == null)
				return PreviewKind.Item;

			var initializeWithFile = info.Type.GetMethod("Initialize", new[] { typeof(string), typeof(uint) });
			return initializeWithFile.DeclaringType != typeof(PreviewHandler) ? PreviewKind.File : PreviewKind.Unknown;
		}

		/// <summary>
		/// Shows the stream with the handler for the name; a name without one gets the empty handler.
		/// </summary>
		public void Preview(string filename, Stream stream)
		{
			Show(filename, handler => handler.Initialize(new ComStream(stream), 0));
		}

		public void Preview(string path)
		{
			Show(path, handler => handler.Initialize(path, 0));
		}

		public void Preview(string filename, IShellItem item)
		{
			PreviewHandlerInfo info;
			if (!TryFindInfo(filename, out info) || info.Guid == Guid.Empty)
			{
				Preview("__noprev", new MemoryStream());
				return;
			}

			Unload();
			var handler = Activator.CreateInstance(Type.GetTypeFromCLSID(info.Guid));
			_current = handler;
			((IInitializeWithItem)handler).Initialize(item, 0);
			var bounds = new RECT(_target.StartBounds);
			((IPreviewHandler)handler).SetWindow(_target.Handle, ref bounds);
			((IPreviewHandler)handler).DoPreview();
		}

		private void Show(string filename, Action<PreviewHandler> initialize)
		{
			PreviewHandlerInfo info;
			if (!TryFindInfo(filename, out info) || info.Type == null)
				info = PreviewHandlers["__noprev"];

			Unload();
			var handler = (PreviewHandler)Activator.CreateInstance(info.Type);
			handler.Bounds = _target.StartBounds;
			Control.FromHandle(_target.Handle).Controls.Add(handler);
			_current = handler;
			initialize(handler);
			handler.DoPreview();
		}

		private void Unload()
		{
			var current = _current;
			_current = null;
			if (current is PreviewHandler handler)
			{
				handler.Unload();
				handler.Dispose();
			}
			else if (current is IPreviewHandler shellHandler)
			{
				shellHandler.Unload();
				Marshal.FinalReleaseComObject(shellHandler);
			}
		}

		private void OnTargetSizeChanged(object sender, SizeChangedEventArgs e)
		{
			if (_current is PreviewHandler handler)
			{
				handler.Bounds = e.Bounds;
			}
			else if (_current is IPreviewHandler shellHandler)
			{
				var bounds = new RECT(e.Bounds);
				shellHandler.SetRect(ref bounds);
			}
		}
	}
}
