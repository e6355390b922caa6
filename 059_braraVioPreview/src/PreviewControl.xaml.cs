/*
 * A WPF control that shows previews through a PreviewService, keyed by file extension or by
 * internal keys such as "__noprev" and "__ex". OnLoaded registers the handlers once and sets
 * IsReady. Setting Document, Refresh or Preview then chooses a stream, shell-item or file path
 * from the service's PreviewKind. Any exception is shown through the error handler. CanPreview
 * runs the registration itself if the control has not loaded yet.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using Panel = System.Windows.Forms.Panel;

namespace braraVio.Preview
{	
	public partial class PreviewControl : UserControl, IPreviewTarget
	{
		private readonly PreviewService _service;
		
		/// <summary>
		/// The default value is PreviewDocument.Empty rather than null, and every change goes
		/// through OnDocumentPropertyChanged.
		/// </summary>
		public static readonly DependencyProperty DocumentProperty = DependencyProperty.Register("Document", typeof (PreviewDocument), typeof (PreviewControl), new UIPropertyMetadata(PreviewDocument.Empty, OnDocumentPropertyChanged));
		
		private static void OnDocumentPropertyChanged(Object sender, DependencyPropertyChangedEventArgs e)
		{
			PreviewControl handler = (PreviewControl)sender;
			
			var document = (PreviewDocument)e.NewValue;			
			// Changes made before the handlers are registered are ignored; OnLoaded later
			// refreshes whatever Document is current.
			if (handler.IsReady == false || document == null)
				return;

			// A document with no registered handler gets the empty preview instead of an error.
			if (handler.CanPreview(document.Name))
				handler.Preview(document);
			else
				handler.PreviewEmpty();
		}

		public PreviewControl()
		{
			this.InitializeComponent();
			this.Loaded += OnLoaded;

			_service = new PreviewService(this);
		}

		public event EventHandler Ready;
		private void NotifyReady()
		{
			if (Ready != null)
				Ready(this, EventArgs.Empty);
		}

		public event EventHandler PreviewHandlersDiscovered;
		private void NotifyPreviewHandlersDiscovered()
		{
			if (PreviewHandlersDiscovered != null)
				PreviewHandlersDiscovered(this, EventArgs.Empty);
		}

        public void Dispose()
        {
            PreviewSurface.Dispose();
        }                
				
		/// <summary>
		/// The extension is matched without a leading dot, for example "pdf".
		/// </summary>
		private bool EnforceOverride(string extension) =>
			Properties.Settings.Default.HandlerExtensionOverrides.Contains(extension);	

		public bool IsReady { get; private set; }

		private void OnLoaded(object sender, EventArgs e)
		{
			// Registration runs only once. CanPreview may call this before the Loaded event, and
			// the later Loaded call then returns here.
			if (this.IsReady)
				return;

			// These "__" keys are not file extensions; PreviewEmpty, DisplayError and the other
			// internal callers pass them to the service by name.
			this._service.PreviewHandlers.Add("__noprev", new PreviewHandlerInfo { Name = "Empty Preview Handler", Type = typeof(EmptyPreviewHandler) });
			this._service.PreviewHandlers.Add("__ex", new PreviewHandlerInfo { Name = "braraVio Error Preview Handler", Type = typeof(ErrorPreviewHandler) });
			this._service.PreviewHandlers.Add("__cstm", new PreviewHandlerInfo { Name = "braraVio Custom Text Preview Handler", Type = typeof(CustomTextPreviewHandler) });
			this._service.PreviewHandlers.Add("__busy", new PreviewHandlerInfo { Name = "braraVio Busy Preview Handler", Type = typeof(BusyPreviewHandler) });

			// "xml" shares the web handler, which is why SaveFileToStream sends an XML file's URI
			// instead of its contents.
			AssociateFileTypes(
				extensions: new[] { "__web", "xml" },
				handler: new PreviewHandlerInfo { Name = "braraVio WebContent Preview Handler", Type = typeof(OnlinePreviewHandler) }
			);

			// The pdf, eml and msg handlers are registered only when HandlerExtensionOverrides
			// lists that extension.
			if (EnforceOverride("pdf"))
			{
				this._service.PreviewHandlers.Add("pdf", new PreviewHandlerInfo { Name = "braraVio PDF Preview Handler", Type = typeof(PdfPreviewHandler) });
			}

			if (EnforceOverride("eml"))
			{
				this._service.PreviewHandlers.Add("eml", new PreviewHandlerInfo { Name = "braraVio Eml Preview Handler", Type = typeof(EmlPreviewHandler) });
			}

			if (EnforceOverride("msg"))
			{
				this._service.PreviewHandlers.Add("msg", new PreviewHandlerInfo { Name = "braraVio Outlook Preview Handler", Type = typeof(OutlookPreviewHandler) });
			}

			AssociateFileTypes(
				extensions: new[] { "txt", "bat", "log", "cmd" },
				handler: new PreviewHandlerInfo { Name = "braraVio Rich Text Preview Handler", Type = typeof(TextPreviewHandler) }
			);

			AssociateFileTypes(
				extensions: new[] { "tif", "tiff", "jpg", "jpeg", "png", "bmp", "gif" },
				handler: new PreviewHandlerInfo { Name = "braraVio Image Preview Handler", Type = typeof(ImagePreviewHandler) }
			);

			// Ready is raised before the pending Document is shown.
			this.IsReady = true;
			this.NotifyReady();

			// Document defaults to Empty, which is not null, so Refresh runs. Empty has a null
			// Name, so Preview shows the empty handler.
			if (Document != null)
			{
				this.Refresh();
			}
		}
				
		private void AssociateFileTypes(IEnumerable<string> extensions, PreviewHandlerInfo handler)
		{
			foreach (var extension in extensions)
				this._service.PreviewHandlers.Add(extension, handler);
		}
		
		public PreviewDocument Document
		{
			get { return (PreviewDocument)GetValue(DocumentProperty); }
			set { SetValue(DocumentProperty, value); }
		}

		public IntPtr Handle
		{
			get { return PreviewSurface.Handle; }
		}

        /// <summary>
        /// The bounds start at 0,0 and truncate the actual size, so a width of 300.7 becomes 300.
        /// </summary>
        public Rectangle StartBounds
		{
			get { return GetCurrentBounds(); }
		}

        private Rectangle GetCurrentBounds()
        {
            return new Rectangle (0, 0, (int)this.ActualWidth, (int)this.ActualHeight);
        }

		public void Refresh()
		{
			if(this.Document == null)
				return;

			this.Preview(this.Document);
		}

		/// <summary>
		/// This triggers the handler registration first, so the lookup never runs against an empty
		/// handler table.
		/// </summary>
		public bool CanPreview(string filename)
		{
			if (IsReady == false)
				OnLoaded(this, EventArgs.Empty);

			return _service.CanPreview(filename);
		}

		public void PreviewEmpty()
		{
			this._service.Preview("__noprev", new MemoryStream());
		}

		public void DisplayError(Exception ex)
		{			
			// A null exception shows an empty error text.
			var stream = new MemoryStream(Encoding.UTF8.GetBytes(ex != null ? ex.ToString() : string.Empty));

			this._service.Preview("__ex", stream);
		}

		public void Preview(PreviewDocument document)
		{
			// Exceptions from every preview path, including a null document, end up in the error
			// handler rather than reaching the caller.
			try
			{
				if (document == null)
					throw new ArgumentNullException("document");

				if (string.IsNullOrEmpty(document.Name))
				{
					this.PreviewEmpty();
					return;
				}

				// Unknown sends the content as a stream, Item sends a shell item, and File sends a
				// path. Any other kind leaves the current preview unchanged.
				switch (this._service.GetSupportedPreviewKind(document.Name))
				{
				case PreviewKind.Unknown:
					PreviewAsStream(document);
					break;
				case PreviewKind.Item:
					PreviewAsItem(document);
					break;
				case PreviewKind.File:
					PreviewAsLocalFile(document);
					break;
				}
			}
			catch (Exception ex)
			{
				this.DisplayError(ex);
			}
		}

		private void PreviewAsUnknown(PreviewDocument document)
		{
		}

		/// <summary>
		/// A missing file shows the empty preview. A name with no handler info, or a handler with
		/// an empty Guid, returns without changing the preview.
		/// </summary>
		private void PreviewAsItem(PreviewDocument document)
		{
			var file = new FileInfo(document.Name);
			if (file.Exists == false)
			{
				PreviewEmpty();
				return;
			}

			PreviewHandlerInfo previewer;

			if (!_service.TryFindInfo(document.Name, out previewer))
				return;

			if (previewer.Guid == Guid.Empty)
				return;

			IShellItem shellItem;
			// This is the interface ID requested for the IShellItem returned through the out
			// parameter.
			var guid = new Guid("43826d1e-e718-42ee-bc55-a1e261c37bfe");

			NativeMethods.SHCreateItemFromParsingName(file.FullName, IntPtr.Zero, guid, out shellItem);
			_service.Preview(document.Name, shellItem);
		}

		/// <summary>
		/// In-memory Bytes take precedence over a file on disk, and the Name is then used only to
		/// choose the handler.
		/// </summary>
		private void PreviewAsStream(PreviewDocument document)
		{
			if (document.Bytes != null)
			{
				this._service.Preview(document.Name, new MemoryStream(document.Bytes));
				return;
			}

			var file = new FileInfo(document.Name);
			if (file.Exists == false)
			{
				this.PreviewEmpty();
				return;
			}

			// The whole file is read into memory, except XML files, which are replaced by their
			// URI.
			Stream stream = SaveFileToStream(file);
			PreviewLocalFileAsStream(document.Name, stream);
		}

		private void PreviewStreamAsLocalFile(string name, FileInfo file)
		{
			if (file == null)
			{
				this.PreviewEmpty();
				return;
			}
			this._service.Preview(file.FullName);
		}

		/// <summary>
		/// Copies Bytes to a temporary file named with the extension taken from Name. It returns
		/// null when the write fails.
		/// </summary>
		private FileInfo SaveStreamToFile(PreviewDocument document)
		{
			string ext = document.Name.ExtractExtension();
			using (var reader = new BinaryReader(new MemoryStream(document.Bytes)))
			{
				var bytes = reader.ReadBytes(document.Bytes.Length);

				FileInfo file;
				if (Temp.TryStoreFile(ext, bytes, out file))
					return file;
			}
			return null;
		}

		/// <summary>
		/// An existing path is previewed directly. Otherwise Bytes are written to a temporary file,
		/// and a failed write shows the empty preview.
		/// </summary>
		private void PreviewAsLocalFile(PreviewDocument document)
		{
			var file = new FileInfo(document.Name);
			if (file.Exists)
			{
				this._service.Preview(file.FullName);
				return;
			}

			var temp = SaveStreamToFile(document);
			this.PreviewStreamAsLocalFile(document.Name, temp);
		}

		private void PreviewLocalFileAsStream(string fullname, Stream stream)
		{
			// Only the short name goes to the service, so "C:\docs\a.txt" becomes "a.txt".
			string filename = new FileInfo(fullname).Name;
			this._service.Preview(filename, stream);
		}
				
		private static Stream SaveFileToStream(FileInfo file)
		{
			if (string.Equals(file.Extension, ".xml", StringComparison.OrdinalIgnoreCase))
			{
				string uri = new Uri(file.FullName).AbsoluteUri;
				return new MemoryStream(Encoding.UTF8.GetBytes(uri), false);
			}

			return new MemoryStream(File.ReadAllBytes(file.FullName));
		}

		public event EventHandler FocusReceived;
		private void NotifyFocusReceived()
		{
			if (this.FocusReceived != null)
				this.FocusReceived(this, EventArgs.Empty);
		}
		
		protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
		{
			// Subscribers receive the truncated bounds before the base class handles the size
			// change.
			this.NotifySizeChanged();
			base.OnRenderSizeChanged(sizeInfo);
		}
		
		public event EventHandler<SizeChangedEventArgs> SizeChanged;
		
		private void NotifySizeChanged()
        {
            if (this.SizeChanged != null)
                this.SizeChanged(this, new SizeChangedEventArgs(GetCurrentBounds()));
        }
	}
}
