/*
 * Shows a preview of .url files in a web browser control that fills the handler. Initialize reads
 * the whole shell-supplied stream as UTF-8 text and keeps it as the address. DoPreview checks that
 * text and either navigates to it or shows a blank page, and Unload blanks the browser before the
 * base unload runs. Initialize must run before DoPreview, since Render reads the stored address.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Windows.Forms;
using braraVio.Preview;

namespace braraVio.Preview
{
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("806ACB77-E232-441E-9DE4-FA5634843BA1")]
    [PreviewHandler(Name="Online Files", Extensions=".url", AppId="806ACB77-E232-441E-9DE4-FA5634843BA1")]
    public class OnlinePreviewHandler : PreviewHandler
    {
        private string _url;

        public OnlinePreviewHandler()
        {
            InitializeComponent();
        }

        public override void Initialize(IStream pstream, uint grfMode)
        {
            // A stream that is not a ComStream makes this cast throw an InvalidCastException.
            var stream = ((ComStream)pstream);

            // Disposing the reader also closes the managed stream, so the content is read only
            // once here.
            using (var reader = new BinaryReader(stream.ManagedStream))
            {
                var bytes = reader.ReadBytes((int) stream.ManagedStream.Length);
                // The entire content becomes the address, and a trailing newline stays in it until
                // Render trims it.
                _url = Encoding.UTF8.GetString(bytes);
            }
        }

        public override void DoPreview()
        {
            Render();
        }

        public override void Unload()
        {
            // Blanking the browser first stops any page that is still loading or running after the
            // preview is unloaded.
            ContentNavigator.Navigate("about:blank");

            base.Unload();
        }

        /**
         * renders the web-pages
         */
        private void Render()
        {
            // Null covers DoPreview being called before Initialize, and empty or whitespace-only
            // content also shows a blank page.
            if (string.IsNullOrWhiteSpace(_url))
            {
                ContentNavigator.Navigate("about:blank");
                return;
            }

            Uri address;
            // Only absolute http, https or file addresses (059 hands a local XML file over as its
            // file:// address) are loaded; anything else, including text that fails to parse, shows
            // a blank page instead of reaching the browser.
            if (!Uri.TryCreate(_url.Trim(), UriKind.Absolute, out address)
                || (address.Scheme != Uri.UriSchemeHttp && address.Scheme != Uri.UriSchemeHttps && !address.IsFile))
            {
                ContentNavigator.Navigate("about:blank");
                return;
            }

            ContentNavigator.Navigate(address);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();

            base.Dispose(disposing);
        }

        private IContainer components;
        private WebBrowser ContentNavigator;

        private void InitializeComponent()
        {
            this.ContentNavigator = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // ContentNavigator
            // 
            this.ContentNavigator.AllowWebBrowserDrop = false;
            this.ContentNavigator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ContentNavigator.IsWebBrowserContextMenuEnabled = false;
            this.ContentNavigator.Location = new System.Drawing.Point(0, 0);
            this.ContentNavigator.MinimumSize = new System.Drawing.Size(20, 20);
            this.ContentNavigator.Name = "ContentNavigator";
            this.ContentNavigator.ScriptErrorsSuppressed = true;
            this.ContentNavigator.Size = new System.Drawing.Size(494, 451);
            this.ContentNavigator.TabIndex = 0;
            this.ContentNavigator.WebBrowserShortcutsEnabled = false;
            // 
            // OnlinePreviewHandler
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ContentNavigator);
            this.Name = "OnlinePreviewHandler";
            this.Size = new System.Drawing.Size(494, 451);
            this.ResumeLayout(false);
        }
    }
}
