using System;
using System.Drawing;
using System.Windows.Forms;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// WrapLabel is a simple extension of the Label class that 
    /// actually wraps its text.
    /// </summary>
    public sealed class WrapLabel : Label
    {
        private bool _growing;

        /// <summary>
        /// Class constructor.
        /// </summary>
        public WrapLabel()
        {
            // AutoSize is turned off so the label keeps its width and only the height follows the
            // text.
            AutoSize = false;
        }

        /// <summary>
        ///  Resizes the label.
        /// </summary>
        private void ResizeLabel()
        {
            // Setting Height fires OnSizeChanged, which calls back here; the flag stops that
            // recursion.
            if (_growing) return;

            try
            {
                _growing = true;

                // The width stays fixed and the height is left unbounded, so the measured height
                // is whatever the wrapped text needs.
                var size = new Size(Width, int.MaxValue);
                size = TextRenderer.MeasureText(Text, Font, size, TextFormatFlags.WordBreak);
                Height = size.Height;
            }
            finally
            {
                _growing = false;
            }
        }

        /// <summary>
        /// Fires when the text on this label has changed.
        ///        
        /// We override this method because we have to recalculate the
        /// visible portion of the label's text.
        ///        
        /// </summary>
        /// <param name="e">A System.EventArgs that contains no event data.</param>
        /// <remarks>Before raising the Control.TextChanged event, Windows Forms controls 
        /// call the Control.OnTextChanged method to raise the event. Inheriting controls 
        /// should call the OnTextChanged method of the base class to ensure registered delegates receive the event.
        /// </remarks>
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);

            ResizeLabel();
        }

        /// <summary>
        /// Fires when the font of this label has changed.
        /// 
        /// We override this method because we have to recalculate the
        /// visible portion of the label's text.
        /// 
        /// </summary>
        /// <param name="e">A System.EventArgs that contains no event data.</param>
        /// <remarks>Before raising the Control.FontChanged event, Windows Forms controls 
        /// call the Control.OnFontChanged method to raise the event. Inheriting controls 
        /// should call the OnFontChanged method of the base class to ensure registered delegates receive the event.
        /// </remarks>
        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);

            ResizeLabel();
        }

        /// <summary>
        /// Resizes the this label.
        /// 
        /// We override this method because we have to recalculate the
        /// visible portion of the label's text.
        /// 
        /// </summary>
        /// <param name="e">A System.EventArgs that contains no event data.</param>
        /// <remarks>When overriding the OnSizeChanged method in a derived class, 
        /// be sure to call the base class's OnSizeChanged method so that registered 
        /// delegates receive the event.
        /// </remarks>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            ResizeLabel();
        }
    }
}
