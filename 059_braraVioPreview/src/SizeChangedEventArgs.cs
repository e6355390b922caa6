using System;
using System.Drawing;

namespace braraVio.Preview
{
	/// <summary>
	/// The new bounds of a preview target.
	/// </summary>
	public class SizeChangedEventArgs : EventArgs
	{
		public SizeChangedEventArgs(Rectangle bounds)
		{
			Bounds = bounds;
		}

		public Rectangle Bounds { get; }
	}
}
