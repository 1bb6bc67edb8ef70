/*
 * Holds an item, an optional resource and a list of values that starts empty; callers fill the
 * list through Values, which hands out the same list rather than a copy.
 */
using System.Collections;

namespace MindFusion.Scheduling.Reporting
{
	internal class RowData
	{
		private Item _item;

		private Resource _resource;

		private ArrayList _values;
		
		/// <summary>
		/// Leaves the resource null.
		/// </summary>
		public RowData(Item item) : this(item, null)
		{
		}

		public RowData(Item item, Resource resource)
		{
			_item =  item;
			_resource = resource;
			_values = new ArrayList();
		}

		public Item Item
		{
			get { return _item; }
		}

		public Resource Resource
		{
			get { return _resource; }
		}

		public ArrayList Values
		{
			get { return _values; }
		}
	}
}
