/*
 * Paints resource-view items in two passes driven by the base ResourceItemProcessor: pass 0 draws
 * each item's shadow, and pass 1 draws the item itself. The item body is drawn by a
 * DefaultResourceItemViewer inside a clip built from the item rectangle. A custom draw event may
 * then be raised. After that the previous clip is restored, and the duration strip and the
 * selection resize bands are painted on top. Both passes share the graphics and painter objects
 * given to the constructor.
 */
using System;
using MindFusion.Drawing;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace MindFusion.Scheduling.Compact
{
	class ResourceItemPainter
		: ResourceItemProcessor
	{
		/// <summary>
		/// Target surface. Its Scroll offset is added to the clip rectangle when an item is drawn.
		/// </summary>
		GraphicsEx _graphics;
		Painter _painter;

		public ResourceItemPainter(Calendar calendar,
			SortedList items,
			GraphicsEx graphics,
			Painter painter)
			: base(calendar, items)
		{
			_graphics = graphics;
			_painter = painter;
		}

		/// <summary>
		/// Chooses the work by pass number. Passes other than 0 and 1 draw nothing, and true is
		/// returned in every case.
		/// </summary>
		protected override bool ProcessItem(Item item,
			Rectangle itemRect, int lengthInPixels, int pass, int lane)
		{
			switch (pass)
			{
				case 0:
					ProcessShadow(item, itemRect, lengthInPixels);
					break;

				case 1:
					ProcessItem(item, itemRect, lengthInPixels);
					break;
			}

			return true;
		}

		private void ProcessItem(Item item,
			Rectangle itemRect, int lengthInPixels)
		{
			DrawItem(_graphics, _painter, item, itemRect, lengthInPixels);
		}

		/// <summary>
		/// Draws an item.
		/// </summary>
		private void DrawItem(GraphicsEx graphics,
			Painter painter, Item item,
			Rectangle itemRect, int lengthInPixels)
		{
			ItemSettings s = Calendar.ItemSettings;

			Style innerStyle = null;

			if (Calendar.ItemSelection.Contains(item))
				innerStyle = new Style(item.SelectedStyle, s.SelectedItemStyle);
			else
				innerStyle = new Style(item.Style, s.Style);

			bool isSelected = Calendar.ItemSelection.Contains(item);
			Rectangle fullRect = itemRect;
			// A selected item gives up ResizeBandSize pixels on each side for the resize bands.
			// For example, with X 10, Width 100 and a band of 4, the body becomes X 14, Width 92.
			if (isSelected)
			{
				fullRect.X += s.ResizeBandSize;
				fullRect.Width -= s.ResizeBandSize;
				fullRect.Width -= s.ResizeBandSize;
			}

			Rectangle durationRect = fullRect;

			// The body starts below a strip MoveBandSize pixels high, and durationRect keeps that
			// strip for the duration bar.
			fullRect.Y += s.MoveBandSize;
			fullRect.Height -= s.MoveBandSize;

			// In left-to-right layout the bar is as wide as the item's length in pixels. In
			// right-to-left layout it keeps the full body width.
			if (!Calendar.IsRightToLeft)
				durationRect.Width = lengthInPixels;

			durationRect.Width -= 1;
			durationRect.Height = s.MoveBandSize;

			Rectangle durationBorderRect = durationRect;
			durationBorderRect.Width = fullRect.Width - 1;

			// The clip is shifted by the scroll offset and grown by one pixel so that the body's
			// right and bottom outline is not cut off.
			Rectangle paintClip = fullRect;
			paintClip.X = paintClip.X + graphics.Scroll.X;
			paintClip.Width += 1;
			paintClip.Y = paintClip.Y + graphics.Scroll.Y;
			paintClip.Height += 1;

			Region oldClip = graphics.Clip;

			Region clip = new Region(paintClip);

			// Intersecting keeps the drawing inside any clip the caller already set.
			if (oldClip != null)
				clip.Intersect(oldClip);

			graphics.Clip = clip;

			// draw the item via the default item viewer
			DefaultResourceItemViewer viewer = new DefaultResourceItemViewer(painter);

			viewer.Draw(new ItemDrawContext(Calendar, item,
				graphics, fullRect, innerStyle, false, false, true, true, false));

			if (Calendar.ShouldRaiseDraw(item))
			{
				int itemIndex = Calendar.Schedule.Items.IndexOf(item);
				TimeSpan st = item.StartTime.TimeOfDay;
				TimeSpan ed = item.EndTime.TimeOfDay;
				Calendar.RaiseDraw(CustomDrawElements.ResourceViewItem,
					innerStyle, fullRect,
					item.HeaderText, graphics, itemIndex,
					item.StartTime.Date, st, ed, item);
			}

			// The caller's clip is restored before the adornments are drawn, so the duration bar
			// and the bands are not limited to the body.
			graphics.Clip = oldClip;

			clip.Dispose();

			if (!item.HideAdornments)
			{
				if (ShouldDraw &&
					Calendar.ResourceViewSettings.ShowResourceDuration == State.Enabled)
				{
					graphics.FillRectangle(Brushes.White, durationBorderRect);

					System.Drawing.Brush durationBrush = new System.Drawing.SolidBrush(innerStyle.FillColor);

					graphics.FillRectangle(durationBrush, durationRect);
					durationBrush.Dispose();

					Pen durationPen = new Pen(innerStyle.LineColor);

					graphics.DrawRectangle(durationPen, durationBorderRect);
					durationPen.Dispose();
				}

				if (isSelected)
				{
					System.Drawing.Brush brush = new System.Drawing.SolidBrush(innerStyle.FillColor);
					Pen pen = new Pen(innerStyle.LineColor);

					// The bands are taken from the unreduced itemRect, so they fill the side
					// margins removed from the body above.
					Rectangle leftBand = itemRect;
					leftBand.Width = s.ResizeBandSize;
					leftBand.Height -= 1;

					if (ShouldDraw)
					{
						graphics.FillRectangle(brush, leftBand);
						graphics.DrawRectangle(pen, leftBand);
					}

					Rectangle rightBand = itemRect;
					rightBand.X = rightBand.Right - s.ResizeBandSize - 1;
					rightBand.Width = s.ResizeBandSize;
					rightBand.Height -= 1;

					if (ShouldDraw)
					{
						graphics.FillRectangle(brush, rightBand);
						graphics.DrawRectangle(pen, rightBand);
					}

					pen.Dispose();
					brush.Dispose();
				}
			}
		}

		private void ProcessShadow(Item item, Rectangle itemRect, int lengthInPixels)
		{
			ItemSettings s = Calendar.ItemSettings;

			// Skipped when default rendering is disabled or the item hides its shadow.
			if (ShouldDraw && !item.HideShadow)
				_painter.DrawShadow(itemRect, s.ShadowStyle,
					s.ShadowColor, s.ShadowOffset);
		}

		protected override int Passes
		{
			get { return 2; }
		}

		private bool ShouldDraw
		{
			get { return Calendar.ItemSettings.EnableDefaultRendering == State.Enabled; }
		}
	}
}
