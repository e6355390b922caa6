namespace braraVio.Preview
{
	using System.Runtime.InteropServices.ComTypes;
	using System.Windows.Forms;

	/// <summary>
	/// Base of the preview handlers: a Windows Forms control that the preview host places on its
	/// surface, hands the document to (as a stream or as a file path) and asks to show it.
	/// </summary>
	public class PreviewHandler : UserControl
	{
		/// <summary>
		/// Takes the document as a stream; handlers that read streams override this.
		/// </summary>
		public virtual void Initialize(IStream pstream, uint grfMode)
		{
		}

		/// <summary>
		/// Takes the document as a file path; handlers that read files override this.
		/// </summary>
		public virtual void Initialize(string pszFilePath, uint grfMode)
		{
		}

		/// <summary>
		/// Shows the document handed in by Initialize.
		/// </summary>
		public virtual void DoPreview()
		{
		}

		/// <summary>
		/// Takes the handler off the host's surface before the host disposes it.
		/// </summary>
		public virtual void Unload()
		{
			this.Parent?.Controls.Remove(this);
		}
	}
}
