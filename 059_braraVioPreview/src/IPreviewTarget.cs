using System;
using System.Drawing;

namespace braraVio.Preview
{
	/// <summary>
	/// The surface that the preview service places its handlers on: a Windows Forms window handle,
	/// its bounds, and the notice when they change.
	/// </summary>
	public interface IPreviewTarget
	{
		IntPtr Handle { get; }

		Rectangle StartBounds { get; }

		event EventHandler<SizeChangedEventArgs> SizeChanged;
	}
}
