/*
 * Hit-tests items against one point and fills a shared HitTestInfo with the first item whose
 * rectangle contains it. For that item it records the bounds and the bounds without bands. It then
 * decides whether the point grabs the start or end resize zone, the top move band, or the item
 * body, guided by the item's Allow flags, selection state and right-to-left layout.
 */
using System;
using System.Collections;
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal class ResourceItemTester : ResourceItemProcessor
	{
		Point _point;
		HitTestInfo _info;

		public ResourceItemTester(
			Calendar calendar, SortedList items, Point point, HitTestInfo info)
			: base(calendar, items)
		{
			_point = point;
			_info = info;
		}

		#region Implemented Abstract

		/// <summary>
		/// Returns true on a miss so the caller may keep going; on a hit it fills _info, sets
		/// ShouldStop and returns false.
		/// </summary>
		protected override bool ProcessItem(
			Item item, Rectangle itemRect, int lengthInPixels, int pass, int lane)
		{
			if (itemRect.Contains(_point.X, _point.Y))
			{
				ItemSettings itSets = Calendar.ItemSettings;

				_info.Item = item;
				_info.ItemBounds = itemRect;

				// The top MoveBandSize pixels are stripped first; for a selected item the left and
				// right resize bands are also cut, e.g. width 100 with band 3 gives X+3 and width
				// 94.
				Rectangle noBand = itemRect;
				noBand.Y += itSets.MoveBandSize;
				noBand.Height -= itSets.MoveBandSize;

				if (Calendar.ItemSelection.Contains(item))
				{
					noBand.X += itSets.ResizeBandSize;
					noBand.Width -= itSets.ResizeBandSize;
					noBand.Width -= itSets.ResizeBandSize;
				}

				_info.ItemBoundsNoBands = noBand;

				Rectangle yOffsetRect = itemRect;
				// In DurationBounds mode resize zones are limited to the duration length
				// (left-to-right only), inset by 1 and clipped to the move band height; otherwise
				// the whole item rectangle is used.
				if (Calendar.ResourceViewSettings.ResourceResizeMethod == ResourceResizeMethod.DurationBounds)
				{
					if (!Calendar.IsRightToLeft)
					{
						yOffsetRect.Width = lengthInPixels;
					}

					// Clip to MoveBand
					yOffsetRect.Inflate(-1,-1);
					yOffsetRect.Height = itSets.MoveBandSize;
				}

				// Resize!
				int resizeBand = Math.Max(itSets.ResizeBandSize, 5);

				if (resizeBand > yOffsetRect.Width/4)
				{
					resizeBand = yOffsetRect.Width /4;
				}

				if (yOffsetRect.Contains(_point.X, _point.Y))
				{
					// Start
					if ( yOffsetRect.Left <= _point.X && _point.X <= yOffsetRect.Left + resizeBand
						&& !Calendar.IsRightToLeft
						&& item.AllowChangeStart )
					{
						_info.Result |= HitTestResults.ItemResizeStart;
					}

					// End
					if ( yOffsetRect.Right - resizeBand <= _point.X && _point.X <= yOffsetRect.Right
						&& !Calendar.IsRightToLeft
						&& item.AllowChangeEnd )
					{
						_info.Result |= HitTestResults.ItemResizeEnd;
					}
				}

				// Any Item
				if ( (_info.Result & HitTestResults.ItemResizeStart) == 0 && (_info.Result & HitTestResults.ItemResizeEnd) == 0 )
				{
					Rectangle moveBand = itemRect;
					moveBand.Height = itSets.MoveBandSize + 1;
					if (item.AllowMove)
					{
						if (moveBand.Contains(_point.X, _point.Y))
						{
							_info.Result |= HitTestResults.ItemMoveOnly; // The user may drag the item only to change its resource.
						}
						else
						{
							_info.Result |= HitTestResults.ItemMove; // The user may drag the item but can also drag the bars of the grid
						}
					}
					else
					{
						_info.Result |= HitTestResults.ItemNoMove;
					}
				}

				_info.ShouldStop = true;

				return false;
			}
			else
			{
				return true;
			}
		}

		protected override bool ProcessSelectedLast
		{
			get
			{
				return false;
			}
		}

		#endregion Implemented Abstract
	}
}
