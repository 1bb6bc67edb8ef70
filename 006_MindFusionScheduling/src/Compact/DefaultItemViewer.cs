/*
 * Draws one calendar item into the rectangle given by an ItemDrawContext, picking a one-row
 * all-day layout or a boxed layout with an icon column, header band and description area. Draw
 * dispatches on the context's all-day flag. Both paths work on a local copy of the context bounds
 * and shrink it as arrows, icons and images are placed, so each later element is laid out in the
 * space that remains. Painting goes through the shared Painter, ImagePainter or the context's icon
 * helpers, and is switched off by EnableDefaultRendering, while the layout arithmetic runs either
 * way.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Windows.Forms;

using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Implements the standard rendering for event items.
	/// </summary>
	internal sealed class DefaultItemViewer
	{
		#region Construction and Destruction

		/// <summary>
		/// Initializes an instance of the DefaultItemViewer class.
		/// </summary>
		public DefaultItemViewer(Painter painter)
		{
			_painter = painter;
		}
		
		#endregion
		
		#region Public methods

		/// <summary>
		/// Renders an item within a calendar.
		/// </summary>
		/// <param name="context">Provides information during drawing operations.</param>
		public void Draw(
			ItemDrawContext context)
		{
			// The context flag, not Item.AllDayEvent, chooses the layout.
			if (context.IsAllDayEvent)
			{
				DrawAllDayEvent(context);
				return;
			}
			
			DrawNonAllDayEvent(context);
		}
		
		public void DrawAllDayEvent(
			ItemDrawContext context)
		{
			Item item = context.Item;
			Calendar calendar = context.Calendar;
			Style style = context.Style;
			// Rectangle is a struct, so bounds is a copy; narrowing it below never changes
			// context.Bounds.
			Rectangle bounds = context.Bounds;
			GraphicsEx graphics = context.Graphics;

			ItemSettings settings = calendar.ItemSettings;
	
			// With default rendering disabled nothing is painted, but bounds are still narrowed
			// exactly as if it were, so the layout does not change.
			bool enableRendering = 
				(calendar.ItemSettings.EnableDefaultRendering == State.Enabled);

			// Left/right arrows serve horizontal segments and up/down arrows vertical ones; they
			// are used only when continuation arrows are shown.
			Bitmap leftArrow =
				calendar.Images["ArrowLeft"] as Bitmap;
			Bitmap upArrow =
				calendar.Images["ArrowUp"] as Bitmap;
			Bitmap rightArrow =
				calendar.Images["ArrowRight"] as Bitmap;
			Bitmap downArrow =
				calendar.Images["ArrowDown"] as Bitmap;
			Bitmap recurrenceBitmap =
				calendar.Images["Recurrence"] as Bitmap;
			Bitmap recurrenceException =
				calendar.Images["RecurrenceException"] as Bitmap;

			// fill & border
			if (enableRendering)
				_painter.FillBackground(bounds, style);

			if (context.IsHorizontal)
			{
				if (enableRendering)
				{
					// The side edges get each end flag only where the item really starts or ends
					// in this segment, or where CapIncompleteSegments forces every end to be
					// treated as closed.
					bool startsOrCapIncomplete = 
						settings.CapIncompleteSegments == State.Enabled || context.StartsHere;
					bool endOrCapIncomplete = 
						settings.CapIncompleteSegments == State.Enabled || context.EndsHere;

					_painter.DrawBorderTopLine(
						bounds,
						style,
						startsOrCapIncomplete,
						endOrCapIncomplete);

					_painter.DrawBorderBottomLine(
						bounds,
						style,
						startsOrCapIncomplete,
						endOrCapIncomplete);
				}
			}
			else
			{
				if (enableRendering)
				{
					bool startsOrCapIncomplete =
						settings.CapIncompleteSegments == State.Enabled || context.StartsHere;
					bool endsOrCapIncomplete =
						settings.CapIncompleteSegments == State.Enabled || context.EndsHere;

					_painter.DrawBorderLeftLine(
						bounds,
						style,
						startsOrCapIncomplete,
						endsOrCapIncomplete);

					_painter.DrawBorderRightLine(
						bounds,
						style,
						startsOrCapIncomplete,
						endsOrCapIncomplete);
				}
			}

			// The leading edge (left when horizontal, top when vertical) is closed only where the
			// item starts here or caps are forced; otherwise the segment stays open on that side.
			if (context.StartsHere || settings.CapIncompleteSegments == State.Enabled)
			{
				if (context.IsHorizontal)
				{
					if (enableRendering)
						_painter.DrawBorderLeftLine(bounds, style, true, true);
				}
				else
				{
					if (enableRendering)
						_painter.DrawBorderTopLine(bounds, style, true, true);
				}
			}

			if (context.EndsHere	|| settings.CapIncompleteSegments == State.Enabled)
			{
				if (context.IsHorizontal)
				{
					if (enableRendering)
						_painter.DrawBorderRightLine(bounds, style, true, true);
				}
				else
				{
					if (enableRendering)
						_painter.DrawBorderBottomLine(bounds, style, true, true);
				}
			}

			// Example: a 10 px wide left arrow is drawn 2 px from the left and centred vertically.
			// Bounds then lose 12 px on the left, so icons and text start after it.
			if (!context.StartsHere && settings.ShowContinuationArrows == State.Enabled)
			{
				if (context.IsHorizontal)
				{
					if (enableRendering)
					{
						graphics.DrawImage(
							leftArrow,
							bounds.Left + 2,
							bounds.Top + bounds.Height / 2 - leftArrow.Height / 2,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}
				
					bounds.X += leftArrow.Width + 2;
					bounds.Width -= leftArrow.Width + 2;
				}
				else
				{
					if (enableRendering)
					{
						graphics.DrawImage(
							upArrow,
							bounds.Left + bounds.Width / 2 - upArrow.Width / 2,
							bounds.Top + 2,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}
				
					bounds.Y += upArrow.Height + 2;
					bounds.Height -= upArrow.Height + 2;
				}
			}

			// The trailing arrow sits at the far end, so only the width or height shrinks and the
			// origin stays put.
			if (!context.EndsHere  
				&& settings.ShowContinuationArrows == State.Enabled)
			{
				if (context.IsHorizontal)
				{
					if (enableRendering)
					{
						graphics.DrawImage(
							rightArrow,
							bounds.Right - rightArrow.Width - 2,
							bounds.Top + bounds.Height / 2 - rightArrow.Height / 2,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}
				
					bounds.Width -= rightArrow.Width + 2;
				}
				else
				{
					if (enableRendering)
					{
						graphics.DrawImage(
							downArrow,
							bounds.Left + bounds.Width / 2 - downArrow.Width / 2,
							bounds.Bottom - downArrow.Height - 2,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}
				
					bounds.Height -= downArrow.Height + 2;
				}
			}

			// The context draws the recurrence and reminder icons and moves bounds past them by
			// ref. Passing true makes them obey the Show…Icons and EnableDefaultRendering
			// settings.
			context.DrawRecurrenceIcon(
				ref bounds,
				true);

			context.DrawReminderIcon(
				ref bounds,
				true);

			// draw image
			Image image = style.Image;
			ImageAlignment imageAlign = style.ImageAlignment;
			// style.Image wins. Otherwise ImageIndex is used only when it lies inside the
			// ImageList, so an out-of-range index just means no image.
			if (image == null && calendar.ImageList != null)
			{
				if (style.ImageIndex >= 0 && style.ImageIndex < calendar.ImageList.Images.Count)
					image = calendar.ImageList.Images[style.ImageIndex];
			}

			if (image != null)
			{
				if (context.IsHorizontal)
				{
					// In a right-to-left calendar a horizontal segment gets no image and keeps its
					// full bounds for the text.
					if (!calendar.IsRightToLeft)
					{
						Rectangle destination = new Rectangle(
							bounds.Left + 2,
							bounds.Top + bounds.Height / 2 - image.Height / 2,
							image.Width,
							image.Height);

						if (destination.Width > image.Width)
							destination.Width = image.Width;
						// Clamping to the remaining width keeps a narrow segment's image inside
						// the space left for text.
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

						bounds.X += destination.Width + 2;
						bounds.Width -= destination.Width + 2;
					}
				}
				else
				{
					// In a vertical segment the image is centred horizontally 2 px below the top,
					// and the text moves down past it.
					Rectangle destination = new Rectangle(
						bounds.Left + bounds.Width / 2 - image.Width / 2,
						bounds.Top + 2,
						image.Width,
						image.Height);

					if (destination.Height > image.Height)
						destination.Height = image.Height;
					if (destination.Height > bounds.Height)
						destination.Height = bounds.Height;

					if (enableRendering)
					{
						ImagePainter.Draw(
							graphics,
							image,
							destination,
							imageAlign,
							calendar.ColorKey);
					}

					bounds.Y += destination.Height + 2;
					bounds.Height -= destination.Height + 2;
				}
			}
			
			// draw text
			if (enableRendering)
				_painter.DrawHeaderText(
					item.HeaderText,
					bounds,
					style);
		}

		/// <summary>
		/// Lays out a boxed item: fill and border, then an icon column on the left, a header band
		/// of HeaderSize height, and the description below it.
		/// </summary>
		public void DrawNonAllDayEvent(
			ItemDrawContext context)
		{
			Item item = context.Item;
			Calendar calendar = context.Calendar;
			Style style = context.Style;
			Rectangle bounds = context.Bounds;
			GraphicsEx graphics = context.Graphics;

			ItemSettings settings = calendar.ItemSettings;
	
			bool enableRendering = 
				(calendar.ItemSettings.EnableDefaultRendering == State.Enabled);

			// fill & border
			if (enableRendering)
				_painter.FillBackground(bounds, style);

			// draw background
			bounds.Width += 1;
			bounds.Height += 1;

			// Bounds are one pixel wider and taller after the fill, so the border and all later
			// layout use the enlarged rectangle.
			if (enableRendering)
				_painter.DrawBorder(bounds, style);

			// draw icons
			Rectangle icons = bounds;
			// Each side's border width is subtracted, giving the inner area shared by the icon
			// column and the text.
			icons = Utilities.InflateRectangleMaxHalf(
				icons,
				- style.BorderLeftWidth,
				- style.BorderTopWidth,
				- style.BorderRightWidth,
				- style.BorderBottomWidth);
			int iconsWidth = 0;

			// pos is the cursor for the icon column. It starts 2 px inside the border and moves
			// down after each icon, while iconsWidth keeps the widest icon seen.
			Rectangle pos = icons;
			pos.X += 2;
			pos.Width -= 2;
			pos.Y += 2;
			pos.Height -= 2;

			if (item.RecurrenceState != RecurrenceState.NotOccurrence)
			{
				Bitmap bitmap = null;
				bool drawn = false;
				if (item.RecurrenceState == RecurrenceState.Occurrence)
				{
					bitmap = calendar.Images["Recurrence"] as Bitmap;
					if (settings.ShowRecurrenceIcons == State.Enabled)
						drawn = true;
				}
				else
				{
					bitmap = calendar.Images["RecurrenceException"] as Bitmap;
					if (settings.ShowRecurrenceExceptionIcons == State.Enabled)
						drawn = true;
				}

				if (drawn)
				{
					if (enableRendering)
					{
						ImagePainter.Draw(
							graphics,
							bitmap,
							pos,
							ImageAlignment.Left | ImageAlignment.Top,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}

					iconsWidth = Math.Max(iconsWidth, bitmap.Width);
					// Only the recurrence icon leaves a 2 px gap below itself; the bell and the
					// style image are stacked without one.
					pos.Y += bitmap.Height + 2;
					pos.Height -= bitmap.Height + 2;
				}
			}

			if (item.Reminder != null)
			{
				Bitmap bitmap = calendar.Images["Bell"] as Bitmap;
				if (settings.ShowReminderIcons == State.Enabled)
				{
					if (enableRendering)
					{
						ImagePainter.Draw(
							graphics,
							bitmap,
							pos,
							ImageAlignment.Left | ImageAlignment.Top,
							MindFusion.Scheduling.Compact.Calendar.InternalColorKey);
					}

					iconsWidth = Math.Max(iconsWidth, bitmap.Width);
					pos.Y += bitmap.Height;
					pos.Height -= bitmap.Height;
				}
			}

			Image image = style.Image;
			if (image == null && calendar.ImageList != null)
			{
				if (style.ImageIndex >= 0 && style.ImageIndex < calendar.ImageList.Images.Count)
					image = calendar.ImageList.Images[style.ImageIndex];
			}

			if (image != null)
			{
				if (enableRendering)
				{
					ImagePainter.Draw(
						graphics,
						image,
						pos,
						ImageAlignment.Left | ImageAlignment.Top,
						calendar.ColorKey);
				}

				iconsWidth = Math.Max(iconsWidth, image.Width);
				pos.Y += image.Height;
				pos.Height -= image.Height;
			}

			// Example: a 16 px recurrence icon and a 20 px image give iconsWidth 20 + 4 = 24, so
			// the text starts 24 px right of the border. With no icons the text is still 4 px in.
			iconsWidth += 4;

			// text
			icons.X += iconsWidth;
			icons.Width -= iconsWidth;

			// header text
			Rectangle headerPosition = icons;
			// Header height comes from the settings and is capped at the item's height, so a short
			// item is all header.
			headerPosition.Height = settings.HeaderSize;
			
			if (headerPosition.Height > bounds.Height)
				headerPosition.Height = bounds.Height;

			// The contents area is what lies below the header, to the right of the icon column.
			icons.Y += headerPosition.Height;
			icons.Height -= headerPosition.Height;

			if (enableRendering)
			{
				_painter.DrawHeaderText(
					item.HeaderText,
					headerPosition,
					style);
			}				

			// contents text
			if (headerPosition.Bottom <= bounds.Bottom)
			{
				// The separator runs along the header's bottom edge, ending 2 px short of its
				// right side. It is drawn only when the header fits inside the item.
				if (enableRendering)
				{
					_painter.DrawLine(
						new Point(headerPosition.Left, headerPosition.Bottom),
						new Point(headerPosition.Right - 2, headerPosition.Bottom),
						style);
				}
			}

			if (enableRendering)
			{
				_painter.DrawContentsText(
					item.DescriptionText, 
					icons, 
					style);
			}
		}

		#endregion
		#region Implementation


		/// <summary>
		/// Painter shared by both layouts; set once by the constructor.
		/// </summary>
		private Painter _painter;

		#endregion
		
	}
}
