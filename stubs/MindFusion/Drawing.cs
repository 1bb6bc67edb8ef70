// Stands in for MindFusion.Drawing's brushes of the scheduling control library: a brush that
// makes a GDI+ brush for a rectangle and writes itself to a string and back.
using System;
using System.Drawing;
using System.Globalization;

namespace MindFusion.Drawing
{
	public abstract class Brush
	{
		public abstract System.Drawing.Brush CreateGdiBrush(Rectangle bounds);

		// Style writes brushes into a '|'-separated string, so the text holds no '|'.
		public static string Serialize(Brush brush)
		{
			SolidBrush solid = brush as SolidBrush;
			if (solid == null)
				throw new NotSupportedException("Only solid brushes can be serialized.");
			return "solid:" + solid.Color.ToArgb().ToString("X8", CultureInfo.InvariantCulture);
		}

		public static Brush Deserialize(string text)
		{
			if (!text.StartsWith("solid:"))
				throw new FormatException("Unknown brush: " + text);
			return new SolidBrush(Color.FromArgb(int.Parse(text.Substring(6), NumberStyles.HexNumber, CultureInfo.InvariantCulture)));
		}
	}

	public class SolidBrush : Brush
	{
		private Color _color;

		public SolidBrush(Color color)
		{
			_color = color;
		}

		public Color Color
		{
			get { return _color; }
		}

		public override System.Drawing.Brush CreateGdiBrush(Rectangle bounds)
		{
			return new System.Drawing.SolidBrush(_color);
		}
	}
}
