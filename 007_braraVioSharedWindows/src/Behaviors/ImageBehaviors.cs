/*
 * A XAML markup extension that draws one Segoe UI Symbol glyph, picked by its code point, into a
 * DrawingImage that is SymbolSize units square.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Windows.Media;

namespace braraVio.Shared.Windows.Behaviors
{
	[MarkupExtensionReturnType(typeof(DrawingImage))]
	public class ImageBehaviors : StaticResourceExtension
	{
		#region Private Fields

		private static readonly FontFamily _fontFamily = new FontFamily(@"Segoe UI Symbol");

		#endregion Private Fields

		#region Public Properties

		public double SymbolSize { get; set; } = 16;

		public int SymbolCode { get; set; }

		#endregion Public Properties

		#region MarkupExtension

		public override object ProvideValue(IServiceProvider serviceProvider)
		{
			// ConvertFromUtf32 throws for values outside the Unicode range or inside the surrogate
			// range, so SymbolCode must be a valid code point.
			var text = new TextBlock { FontFamily = _fontFamily, Text = char.ConvertFromUtf32(SymbolCode) };
			var brush = new VisualBrush { Visual = text, Stretch = Stretch.Uniform };
			var geometry = new GeometryDrawing { Brush = brush, Geometry = new RectangleGeometry(new Rect(0, 0, SymbolSize, SymbolSize)) };
			return new DrawingImage(geometry);
		}

		#endregion MarkupExtension
	}
}
