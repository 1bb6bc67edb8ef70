/*
 * Paints schedule items on a timetable view in three passes, each arriving in ProcessItem with a
 * pass number: 0 fills the optional span band, 1 draws shadows and 2 draws the item with its move
 * and resize bands. Process first sets the shared _band field from the content bounds, so it must
 * run before any span is filled. Each pass receives a rectangle already trimmed to exact bounds
 * when padding is off. Every fill, outline and shadow is gated by ShouldDraw, while the default
 * viewer and the Draw event run regardless.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;

using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal class ScheduleItemPainter : ScheduleItemProcessor
	{
		/// <summary>
		/// Target surface and painter given at construction; every pass draws through these.
		/// </summary>
		MindFusion.Drawing.GraphicsEx	_graphics;
		Painter							_painter;
		/// <summary>
		/// Strip along the leading edge of the content area where item spans are filled; set per
		/// Process call and read by ProcessFillSpan.
		/// </summary>
		System.Drawing.Rectangle		_band;

		public ScheduleItemPainter(MindFusion.Drawing.GraphicsEx graphics,
			Calendar calendar, SortedList items, int segmentHeight,
			Painter painter, Orientation orientation) :
			base(calendar, items, segmentHeight, orientation)
		{
			_graphics = graphics;
			_painter = painter;
		}

		override public void Process(DateTime startTime, DateTime endTime,
			Rectangle contentsBounds, TimeSpan start, TimeSpan end,
			TimeSpan dayStart, TimeSpan dayEnd, Resource reference)
		{
			// The band takes ColumnBandSize minus one pixel, capped at the content size; for
			// example, a size of 8 gives a 7-pixel strip, but a 5-pixel-wide column clips it to 5.
			if(Orientation == Orientation.Vertical)
			{
				_band = contentsBounds;
				_band.Width = Calendar.TimetableSettings.ColumnBandSize - 1;
				if(_band.Width > contentsBounds.Width)
					_band.Width = contentsBounds.Width;
			}
			else
			{
				_band = contentsBounds;
				_band.Height = Calendar.TimetableSettings.ColumnBandSize - 1;
				if(_band.Height > contentsBounds.Height)
					_band.Height = contentsBounds.Height;
			}

			base.Process (
				startTime,
				endTime,
				contentsBounds,
				start,
				end,
				dayStart,
				dayEnd,
				reference);
		}

		override protected bool ProcessItem(
			Item item,
			Rectangle itemRect,
			bool startsHere,
			bool endsHere,
			int pass)
		{
			TimetableSettings tblSettings = Calendar.TimetableSettings;
			Rectangle r = itemRect;
			// Exact bounds are applied here only when padding is off; FillItemSpan applies them
			// only when padding is on, so a span rectangle gets them exactly once.
			if(tblSettings.ShowPadding == State.Disabled)
				r = CalculateExactBounds(item, r, startsHere, endsHere);

			switch(pass)
			{
				case 0:
					if(tblSettings.ShowItemSpans == State.Enabled)
						ProcessFillSpan(item, r, startsHere, endsHere);
					break;
				case 1:
					ProcessShadow(item, r, startsHere, endsHere);
					break;
				case 2:
					ProcessItem(item, r, startsHere, endsHere);
					break;
			}
			// Returns true for every item and pass.
			return true;
		}

		protected override int Passes
		{
			get
			{
				return 3;
			}
		}

		private void ProcessItem(
			Item item,
			Rectangle itemRect,
			bool startsHere,
			bool endsHere)
		{
			DrawItem(_graphics, _painter, item, itemRect, startsHere, endsHere);
		}

		private void DrawItem(
			GraphicsEx graphics,
			Painter	painter,
			Item	item,
			Rectangle itemRect,
			bool	startsHere,
			bool	endsHere)
		{
			ItemSettings settings = Calendar.ItemSettings;
			// compute item style
			Style style = null;
			bool selected = false;
			// Selection picks the selected style pair; each Style merges the item's own style with
			// the calendar-wide default.
			if(Calendar.ItemSelection.Contains(item))
			{
				style = new Style(item.SelectedStyle, settings.SelectedItemStyle);
				selected = true;
			}
			else
				style = new Style(item.Style, settings.Style);

			// measure resize/move bands
			Rectangle moveBand = Rectangle.Empty;
			Rectangle resBand1 = Rectangle.Empty;
			Rectangle resBand2 = Rectangle.Empty;

			// Only selected items get resize bands, carved off the start and/or end of the
			// rectangle so the body shrinks accordingly; ProcessFillSpan repeats the same trimming
			// so spans line up with the body.
			if(selected)
			{
				if(Orientation == Orientation.Vertical)
				{
					if(startsHere)
					{
						resBand1 = itemRect;
						resBand1.Height = settings.ResizeBandSize;
						itemRect.Y += settings.ResizeBandSize;
						itemRect.Height -= settings.ResizeBandSize;
					}

					if(endsHere)
					{
						resBand2 = itemRect;
						resBand2.Y = resBand2.Bottom - settings.ResizeBandSize;
						resBand2.Height = settings.ResizeBandSize;
						itemRect.Height -= settings.ResizeBandSize;
					}
				}
				else
				{
					if(startsHere)
					{
						resBand1 = itemRect;
						resBand1.Width = settings.ResizeBandSize;
						itemRect.X += settings.ResizeBandSize;
						itemRect.Width -= settings.ResizeBandSize;
					}

					if(endsHere)
					{
						resBand2 = itemRect;
						resBand2.X = resBand2.Right - settings.ResizeBandSize;
						resBand2.Width = settings.ResizeBandSize;
						itemRect.Width -= settings.ResizeBandSize;
					}
				}
			}

			if(Orientation == Orientation.Vertical)
			{
				moveBand = itemRect;
				moveBand.Width = settings.MoveBandSize;
				// The body is shifted by MoveBandSize minus one, so it overlaps the move band by
				// one pixel and their borders share a line; a band size of 5 moves the body by 4.
				itemRect.X += Math.Max(0, settings.MoveBandSize - 1);
				itemRect.Width -= Math.Max(0, settings.MoveBandSize - 1);
			}
			else
			{
				moveBand = itemRect;
				moveBand.Height = settings.MoveBandSize;
				itemRect.Y += Math.Max(0, settings.MoveBandSize - 1);
				itemRect.Height -= Math.Max(0, settings.MoveBandSize - 1);
			}

			// draw item using a default viewer
			DefaultItemViewer viewer = new DefaultItemViewer(painter);
			// The viewer draws the trimmed body before the event is raised and before any
			// adornment is painted over the bands.
			viewer.Draw(new ItemDrawContext(Calendar, item, graphics, itemRect,
				style, false, false, startsHere, endsHere, false));

			// raise Draw event
			if(Calendar.ShouldRaiseDraw(item))
			{
				int itemIndex = Calendar.Schedule.Items.IndexOf(item);
				TimeSpan dayStart = item.StartTime.TimeOfDay;
				TimeSpan dayEnd = item.EndTime.TimeOfDay;
				Rectangle contentsBounds = itemRect;
				// The bounds passed to the event are one pixel larger in each direction than the
				// body rectangle.
				contentsBounds.Width += 1;
				contentsBounds.Height += 1;

				Calendar.RaiseDraw(CustomDrawElements.ScheduleItem,
					style, contentsBounds, item.HeaderText, painter.Target, itemIndex,
					item.StartTime.Date, dayStart, dayEnd, item);
			}

			System.Drawing.Pen pen = new System.Drawing.Pen(style.LineColor);
			System.Drawing.Brush brush = new System.Drawing.SolidBrush(style.FillColor);

			if(!item.HideAdornments)
			{
				// draw the move band
				if(ShouldDraw)
					graphics.FillRectangle(Brushes.White, moveBand);

				// A zero-length item has no span to fill, so a small triangle marks its time
				// inside the move band instead.
				if(item.StartTime == item.EndTime)
				{
					// draw arrow cursor like shape
					Point[] points = null;
					TimetableSettings tblSettings = Calendar.TimetableSettings;

					TimeSpan chartStart = TimeSpans.FromMinutes(tblSettings.StartTime);
					TimeSpan cellTime = tblSettings.CellTime;
					TimeSpan itemTime = item.StartTime.TimeOfDay;
					// Offset of the item within its cell, converted to pixels by integer division;
					// for example, with chart start 8:00, 30-minute cells, an item at 9:10 and
					// 20-pixel segments, 70 minutes mod 30 gives 10 minutes, and 20·10/30
					// truncates to 6 pixels.
					long delta = (itemTime.Ticks - chartStart.Ticks) % cellTime.Ticks;
					// in pixels
					delta = SegmentSize * delta / cellTime.Ticks;

					if(Orientation == Orientation.Vertical)
					{
						int height = moveBand.Width;
						// The triangle's length equals the band's thickness but is clipped so it
						// stays inside the band, never going below zero.
						if(delta + height > moveBand.Height)
							height = moveBand.Height - (int)delta;
						if(height < 0)
							height = 0;

						int top = moveBand.Top;
						// With padding off the triangle is anchored at zero rather than at the
						// band's edge.
						if(tblSettings.ShowPadding == State.Disabled)
							top = 0;

						points = new Point[3];

						points[0] = new Point(moveBand.Left, top + (int)delta);
						points[1] = new Point(moveBand.Right, top + (int)delta);
						points[2] = new Point(moveBand.Right, top + (int)delta + height);
					}
					else
					{
						int width = moveBand.Height;
						if(width + delta > moveBand.Width)
							width = moveBand.Width - (int)delta;
						if(width < 0)
							width = 0;

						// In right-to-left layout no points are built, so points stays null and
						// no mark is drawn.
						if(!Calendar.IsRightToLeft)
						{

							int left = moveBand.Left;
							if(tblSettings.ShowPadding == State.Disabled)
								left = 0;

							points = new Point[3];

							points[0] = new Point(left + (int)delta, moveBand.Top);
							points[1] = new Point(left + (int)delta, moveBand.Bottom);
							points[2] = new Point(left + (int)delta + width, moveBand.Bottom);
						}
					}

					if(ShouldDraw && points != null)
					{
						graphics.FillPolygon(brush, points);
						graphics.DrawPolygon(pen, points);
					}
				}
				else
				{
					// Items with duration get their fill across the move band instead of the
					// triangle.
					FillItemSpan(graphics, item, moveBand, brush, startsHere, endsHere);
				}
	
				// outline the item
				if(ShouldDraw)
					graphics.DrawRectangle(pen, moveBand);

				// fill resize points
				if(ShouldDraw)
				{
					if(selected)
					{
						if(startsHere)
						{
							graphics.FillRectangle(brush, resBand1);
							graphics.DrawRectangle(pen, resBand1);
						}

						if(endsHere)
						{
							graphics.FillRectangle(brush, resBand2);
							graphics.DrawRectangle(pen, resBand2);
						}
					}
				}
			}

			// Pen and brush are created per call and disposed here, even when adornments are
			// hidden.
			brush.Dispose();
			pen.Dispose();
		}

		private void ProcessShadow(
			Item item,
			Rectangle itemRect,
			bool startsHere,
			bool endsHere)
		{
			ItemSettings settings = Calendar.ItemSettings;
			// Shadows are drawn in pass 1 and use the calendar-wide shadow settings; items can opt
			// out through HideShadow.
			if(ShouldDraw)
				if(!item.HideShadow)
					_painter.DrawShadow(itemRect,
						settings.ShadowStyle,
						settings.ShadowColor,
						settings.ShadowOffset);
		}

		private void ProcessFillSpan(
			Item item,
			Rectangle itemRect,
			bool startsHere,
			bool endsHere)
		{
			ItemSettings settings = Calendar.ItemSettings;
			Style style = null;
			if(Calendar.ItemSelection.Contains(item))
				style = new Style(item.SelectedStyle, settings.SelectedItemStyle);
			else
				style = new Style(item.Style, settings.Style);

			// Same resize-band trimming as in DrawItem, so the filled span does not run under the
			// resize bands.
			if(Calendar.ItemSelection.Contains(item))
			{
				if(Orientation == Orientation.Vertical)
				{
					if(startsHere)
					{
						itemRect.Y += settings.ResizeBandSize;
						itemRect.Height -= settings.ResizeBandSize;
					}
					if(endsHere)
					{
						itemRect.Height -= settings.ResizeBandSize;
					}
				}
				else
				{
					if(startsHere)
					{
						itemRect.X += settings.ResizeBandSize;
						itemRect.Width -= settings.ResizeBandSize;
					}
					if(endsHere)
					{
						itemRect.Width -= settings.ResizeBandSize;
					}
				}				
			}

			System.Drawing.Brush brush = new System.Drawing.SolidBrush(style.FillColor);

			Rectangle r = Rectangle.Empty;
			// The span takes its position along the time axis from the item and its thickness and
			// cross position from _band, which Process must have set first.
			if(Orientation == Orientation.Vertical)
				r = new Rectangle(_band.X, itemRect.Y, _band.Width, itemRect.Height);
			else
				r = new Rectangle(itemRect.X, _band.Y, itemRect.Width, _band.Height);
			FillItemSpan(_graphics, item, r, brush, startsHere, endsHere);

			brush.Dispose();
		}

		private void FillItemSpan(
			GraphicsEx graphics,
			Item item,
			Rectangle bounds,
			System.Drawing.Brush brush,
			bool	startsHere,
			bool	endsHere)
		{
			Rectangle r = bounds;
			// Padding on means the incoming rectangle is still padded, so exact bounds are
			// computed here.
			if(Calendar.TimetableSettings.ShowPadding == State.Enabled)
				r = CalculateExactBounds(item, bounds, startsHere, endsHere);

			if(ShouldDraw)
				graphics.FillRectangle(brush, r);
		}

		private bool ShouldDraw
		{
			get
			{
				// Default rendering can be switched off through ItemSettings; the default viewer
				// and the Draw event are not affected by it.
				return Calendar.ItemSettings.EnableDefaultRendering == State.Enabled;
			}
		}		
	}
}
