	/*
	 * Shows the text of a stream in the read-only ErrorTextBox. Initialize requires a ComStream
	 * and rewinds it when it can seek. It then reads the stream as UTF-8 with byte-order-mark
	 * detection and leaves the stream open.
	 */
	using Control = System.Windows.Forms.Control;
using System.Runtime.InteropServices.ComTypes;
using System.IO;
using System.Text;

namespace braraVio.Preview
{
    public partial class ErrorPreviewHandler : PreviewHandler
    {
        public ErrorPreviewHandler()
        {
            InitializeComponent();
        }

        public override void Initialize(IStream pstream, uint grfMode)
        {
            ComStream stream = (ComStream)pstream;
            if (stream.ManagedStream.CanSeek)
                stream.ManagedStream.Seek(0, SeekOrigin.Begin);

            using (var reader = new StreamReader(stream.ManagedStream, Encoding.UTF8, true, 1024, true))
            {
                ErrorTextBox.Text = reader.ReadToEnd();
            }
        }
    }
}
