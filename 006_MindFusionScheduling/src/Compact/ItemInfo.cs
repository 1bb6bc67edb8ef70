/*
 * Immutable record pairing an item with its rectangle and two flags, StartsHere and EndsHere; only
 * the constructor writes the fields and the properties expose them read-only.
 */
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal class ItemInfo
	{
		Item _item;
		Rectangle _itemRect;
		bool _startsHere;
		bool _endsHere;

		public ItemInfo(Item item, Rectangle itemRect, bool startsHere, bool endsHere)
		{
			_item = item;
			_itemRect = itemRect;
			_startsHere = startsHere;
			_endsHere = endsHere;
		}

		public Item Item
		{
			get
			{
				return _item;
			}
		}

		public Rectangle ItemRect
		{
			get
			{
				return _itemRect;
			}
		}

		public bool StartsHere
		{
			get
			{
				return _startsHere;
			}
		}

		public bool EndsHere
		{
			get
			{
				return _endsHere;
			}
		}
	}
}
