/*
 * WinForms label with AutoSize turned off that sets its own height to fit its word-wrapped text at
 * the current width whenever text, font or size changes.
 */
using System.Drawing;
using System.Windows.Forms;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components.Wrappers {
  public sealed class WrapLabel : Label
  {
	  private bool _growing;

	  public WrapLabel()
    {
      this.AutoSize = false;
    }

    protected override void OnTextChanged(System.EventArgs e)
    {
      base.OnTextChanged(e);
      this.ResizeLabel();
    }

    protected override void OnFontChanged(System.EventArgs e)
    {
      base.OnFontChanged(e);
      this.ResizeLabel();
    }

    protected override void OnSizeChanged(System.EventArgs e)
    {
      base.OnSizeChanged(e);
      this.ResizeLabel();
    }

    private void ResizeLabel()
    {
      // Setting Height raises OnSizeChanged, which calls back in here; the _growing flag ends that
      // recursion after one pass.
      if (_growing)
        return;

      try
      {
        this._growing = true;
        // Width stays fixed and height is unbounded, so the measured height is exactly what the
        // wrapped lines need.
        var maximumSize = new Size(this.Width, int.MaxValue);
	      maximumSize = TextRenderer.MeasureText(this.Text, this.Font, maximumSize, TextFormatFlags.WordBreak);
	      this.Height = maximumSize.Height;
      }
      finally
      {
        this._growing = false;
      }
    }
  }
}
