/*
 * Draws a resource header cell: a header-styled background and border, an optional image at the
 * left, then the header text in the remaining width. Painting is switched off by
 * EnableDefaultRendering, but the text bounds still move past the image so the layout stays the
 * same.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;

using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal sealed class DefaultResourceItemViewer
	{
		#region Construction and Destruction

		public DefaultResourceItemViewer(Painter painter)
		{
			_painter = painter;
		}

		#endregion

		public void Draw(ItemDrawContext context)
		{
			Calendar calendar = context.Calendar;
			Style style = context.Style;
			// Rectangle is a struct, so narrowing bounds here leaves context.Bounds unchanged.
			Rectangle bounds = context.Bounds;
			GraphicsEx graphics = context.Graphics;

			bool enableRendering = 
				(calendar.ItemSettings.EnableDefaultRendering == State.Enabled);

			// draw background
			if (enableRendering)
			{
				_painter.FillHeaderBackground(bounds, style);
				_painter.DrawHeaderBorder(bounds, style);
			}

			// draw image
			Image image = style.Image;
			ImageAlignment imageAlign = style.ImageAlignment;
			if (image == null && calendar.ImageList != null)
			{
				if (style.ImageIndex >= 0 && style.ImageIndex < calendar.ImageList.Images.Count)
					image = calendar.ImageList.Images[style.ImageIndex];
			}

			// In a right-to-left calendar no image is drawn, and the text keeps the full width.
			if (image != null && !calendar.IsRightToLeft)
			{
				Rectangle destination = new Rectangle(
					bounds.Left + 2,
					bounds.Top + bounds.Height / 2 - image.Height / 2,
					image.Width,
					image.Height);

				if (destination.Width > image.Width)
					destination.Width = image.Width;
				if (destination.Width > bounds.Width)
					destination.Width = bounds.Width;

				if (enableRendering)
				{
					ImagePainter.Draw(
						graphics,
						image,
						destination,
						imageAlign,
						calendar.ColorKey);
				}

				// Example: a 16 px image in a 100 px cell starts the text at X + 18 with width 82.
				bounds.X += destination.Width + 2;
				bounds.Width -= destination.Width + 2;
			}

			// draw text
			if (enableRendering)
			{
				_painter.DrawHeaderText(
					context.Item.HeaderText,
					bounds,
					context.Style);
			}
		}

		#region Implementation

		private Painter		_painter;

		#endregion
	}
}
