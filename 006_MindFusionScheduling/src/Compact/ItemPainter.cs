/*
 * Paints calendar items in two passes run by the base ItemProcessor: pass 0 draws each item's
 * shadow and pass 1 draws the item itself through a DefaultItemViewer under a clip set to the
 * item's bounds. After drawing an item it raises the calendar's custom Draw event when the
 * calendar asks for one. ProcessMark draws the arrow images that show hidden items before or after
 * a cell. The EnableDefaultRendering setting gates shadows and arrows but not item bodies.
 */
using System;
using MindFusion.Drawing;
using System.Drawing;
using System.Collections;

namespace MindFusion.Scheduling.Compact
{
	internal class ItemPainter : ItemProcessor
	{
		private GraphicsEx _graphics;
		private Painter	_painter;

		public ItemPainter(GraphicsEx graphics, Calendar calendar, SortedList items,
			Painter painter, Orientation orientation, TimeUnit cellType) :
			base(calendar, items, orientation, cellType)
		{
			_graphics = graphics;
			_painter = painter;
		}

		protected override bool ShouldProcessItem(Item item, ArrayList dayBounds, DateTime startTime, DateTime endTime)
		{
			// A zero-length item uses <= against the start bound so it still counts when it sits
			// exactly on startTime; for interval 10:00–11:00 an instant item at 10:00 is kept,
			// while an item 09:00–10:00 is rejected by the strict test below.
			if (item.StartTime == item.EndTime)
				return item.StartTime < endTime && startTime <= item.EndTime;
			
			return item.StartTime < endTime && startTime < item.EndTime;
		}

		protected override bool ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere, int pass)
		{
			// Pass numbers other than 0 and 1 draw nothing, and every pass reports true.
			switch (pass)
			{
				case 0:
					ProcessShadow(item, itemRect, startsHere, endsHere);
					break;

				case 1:
					ProcessItem(item, itemRect, startsHere, endsHere);
					break;
			}
			
			return true;
		}

		/// <summary>
		/// Draws item rectangle and item header and footer text for real item.
		/// </summary>
		/// <param name="item">Item for processing.</param>
		/// <param name="itemRect">Drawing bounds.</param>
		/// <param name="startsHere">Is real start of the item.</param>
		/// <param name="endsHere">Is real end of the item.</param>
		private void ProcessItem(Item item, Rectangle itemRect, bool startsHere, bool endsHere)
		{
			DrawItem(_graphics, _painter, item, itemRect, startsHere, endsHere);
		}

		private void DrawItem(GraphicsEx graphics, Painter painter, Item item, Rectangle itemRect, bool startsHere, bool endsHere)
		{
			ItemSettings itemSettings = this.Calendar.ItemSettings;
			Style style = null;

			// Selection decides which pair of item-level and calendar-level styles builds the
			// Style passed to the viewer and the Draw event.
			if (this.Calendar.ItemSelection.Contains(item))
				style = new Style(item.SelectedStyle, itemSettings.SelectedItemStyle);
			else
				style = new Style(item.Style, itemSettings.Style);

			Region oldClip = graphics.Clip;

			// The clip is shifted by the scroll offset and grown by one pixel so the right and
			// bottom border lines stay inside it; itemRect (10,20,50,30) with scroll (5,0) gives
			// (15,20,51,31).
			Rectangle updatedRect = new Rectangle(
				itemRect.X + graphics.Scroll.X,
				itemRect.Y + graphics.Scroll.Y,
				itemRect.Width + 1,
				itemRect.Height + 1);

			Region clip = new Region(updatedRect);
			
			// Intersecting with the previous clip keeps the item from painting outside the area
			// already being drawn.
			if (oldClip != null) 
				clip.Intersect(oldClip);

			graphics.Clip = clip;

			ItemDrawContext ctx = new ItemDrawContext(this.Calendar, item, graphics, itemRect, 
				style, true, this.Orientation == Orientation.Horizontal, startsHere, endsHere, 
				false);

			new DefaultItemViewer(painter).Draw(ctx);

			// The event gets the item's index in the schedule, its start date and its start and
			// end times of day, and it runs while the item clip is still set.
			if (this.Calendar.ShouldRaiseDraw(item))
			{
				int index = this.Calendar.Schedule.Items.IndexOf(item);
				TimeSpan startTime = item.StartTime.TimeOfDay;
				TimeSpan endTime = item.EndTime.TimeOfDay;
				this.Calendar.RaiseDraw(CustomDrawElements.CalendarItem,
					style, itemRect, item.HeaderText, painter.Target, index, 
					item.StartTime.Date, startTime, endTime, item);
			}

			// The old clip is restored before the temporary region is disposed, so later items
			// draw under the original clip.
			graphics.Clip = oldClip;
			clip.Dispose();
		}

		/// <summary>
		/// Draws shadow for the item.
		/// </summary>
		/// <param name="item">Item for processing.</param>
		/// <param name="itemRect">Drawing bounds.</param>
		/// <param name="startsHere">Is real start of the item.</param>
		/// <param name="endsHere">Is real end of the item.</param>
		private void ProcessShadow(Item item, Rectangle itemRect, bool startsHere, bool endsHere)
		{
			ItemSettings settings = this.Calendar.ItemSettings;

			// The shadow is skipped when default rendering is off or the item hides its shadow.
			if (ShouldDraw && !item.HideShadow)
				_painter.DrawShadow(itemRect, settings.ShadowStyle, settings.ShadowColor, settings.ShadowOffset);
		}

		protected override bool ProcessMark(DateTime day, Rectangle markRect, bool more)
		{
			Image image = null;

			// Vertical layouts use down for more and up for less; horizontal layouts use right for
			// more and left for less, swapped for right-to-left.
			if (more)
			{
				if (this.Orientation == Orientation.Vertical)
					image = MoreDown;
				else if (this.Calendar.IsRightToLeft)
					image = MoreLeft;
				else
					image = MoreRight;
			}
			else // less
			{
				if (this.Orientation == Orientation.Vertical)
					image = MoreUp;
				else if (this.Calendar.IsRightToLeft)
					image = MoreRight;
				else
					image = MoreLeft;
			}

			if (ShouldDraw)
				_graphics.DrawImage(image, markRect.X, markRect.Y);
			
			return true;
		}

		#region Overrides

		protected override int Passes
		{
			get
			{
				return 2;
			}
		}

		private bool ShouldDraw
		{
			get
			{
				// This check gates only shadows and arrow marks; DrawItem paints item bodies
				// whatever its value.
				return this.Calendar.ItemSettings.EnableDefaultRendering == State.Enabled;
			}
		}

		#endregion
	}
}
