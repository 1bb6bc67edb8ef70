using System;
using System.Drawing;

using MindFusion.Scheduling;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Stores information necessary for the operation of the compact view hit test function.
	/// </summary>
	internal class HitTestInfo
	{
		#region Construction
		/// <summary>
		/// Initializes a new instance of this class.
		/// </summary>
		public HitTestInfo()
			: this(true)
		{ }

		/// <summary>
		/// Initializes a new instance of this class.
		/// </summary>
		/// <param name="testItems">Specifies whether items should be tested.</param>
		public HitTestInfo(bool testItems)
		{
			// DateTime.MinValue stands for "no date", and Rectangle.Empty, null, "" and -1 stand
			// for "no hit". Result starts as None until a hit test sets it.
			_date = DateTime.MinValue;
			_endDate = DateTime.MinValue;
			_exactDate = DateTime.MinValue;
			_item = null;
			_result = HitTestResults.None;
			_bounds = Rectangle.Empty;
			_itemBounds = Rectangle.Empty;
			_itemBoundsNoBands = Rectangle.Empty;
			_contact = null;
			_resource = null;
			_location = null;
			_task = null;
			_text = "";
			// Index and ListLane use -1 to mean that no element or lane was hit.
			_index = -1;
			_listLane = -1;
			// ShouldStop lets a caller end a hit-test traversal early once a match has been found.
			_shouldStop = false;
			// TestItems is fixed when the object is built, so a test that skips items cannot be
			// switched on later. The parameterless constructor tests items.
			_testItems = testItems;
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Gets or sets the type of the hit.
		/// </summary>
		public HitTestResults Result
		{
			get
			{
				return _result;
			}
			set
			{
				_result = value;
			}
		}

		/// <summary>
		/// Gets or sets the starting date of the hit test element.
		/// </summary>
		public DateTime Date
		{
			get
			{
				return _date;
			}
			set
			{
				_date = value;
			}
		}

		/// <summary>
		/// Gets or sets the ending date of the hit test element.
		/// </summary>
		public DateTime EndDate
		{
			get
			{
				return _endDate;
			}
			set
			{
				_endDate = value;
			}
		}

		/// <summary>
		/// Gets or sets the exact date of the hit test position.
		/// </summary>
		public DateTime ExactDate
		{
			get
			{
				return _exactDate;
			}
			set
			{
				_exactDate = value;
			}
		}

		/// <summary>
		/// Gets or sets the hit test item.
		/// </summary>
		public Item Item
		{
			get
			{
				return _item;
			}
			set
			{
				_item = value;
			}
		}

		/// <summary>
		/// Gets or sets the bounds of the hit test element.
		/// </summary>
		public Rectangle Bounds
		{
			get
			{
				return _bounds;
			}
			set
			{
				_bounds = value;
			}
		}

		/// <summary>
		/// Gets or sets the item bounds.
		/// </summary>
		public Rectangle ItemBounds
		{
			get
			{
				return _itemBounds;
			}
			set
			{
				_itemBounds = value;
			}
		}

		/// <summary>
		/// Gets or sets the item bounds without the item bands.
		/// </summary>
		public Rectangle ItemBoundsNoBands
		{
			get
			{
				return this._itemBoundsNoBands;
			}
			set
			{
				this._itemBoundsNoBands = value;
			}
		}

		/// <summary>
		/// Gets or sets the contact hit test item.
		/// </summary>
		public Contact Contact
		{
			get
			{
				return _contact;
			}
			set
			{
				_contact = value;
			}
		}

		/// <summary>
		/// Gets or sets the resource hit test item.
		/// </summary>
		public Resource Resource
		{
			get
			{
				return _resource;
			}
			set
			{
				_resource = value;
			}
		}

		/// <summary>
		/// Gets or sets the location hit test item.
		/// </summary>
		public Location Location
		{
			get
			{
				return _location;
			}
			set
			{
				_location = value;
			}
		}

		/// <summary>
		/// Gets or sets the task hit test item.
		/// </summary>
		public Task Task
		{
			get
			{
				return _task;
			}
			set
			{
				_task = value;
			}
		}

		/// <summary>
		/// Gets or sets the text of the hit test element.
		/// </summary>
		public string Text
		{
			get
			{
				return _text;
			}
			set
			{
				_text = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the index of the hit test element.
		/// </summary>
		public int Index
		{
			get
			{
				return _index;
			}
			set
			{
				_index = value;
			}
		}

		/// <summary>
		/// Gets or sets whether the hit test should stop.
		/// </summary>
		public bool ShouldStop
		{
			get
			{
				return _shouldStop;
			}
			set
			{
				_shouldStop = value;
			}
		}

		/// <summary>
		/// Gets whether items should be tested.
		/// </summary>
		public bool TestItems
		{
			get
			{
				return _testItems;
			}
		}

		/// <summary>
		/// This holds a lane index, with -1 meaning none; it is set and read by hit-test code.
		/// </summary>
		public int ListLane
		{
			get
			{
				return this._listLane;
			}
			set
			{
				this._listLane = value;
			}
		}
		#endregion

		#region Private Fields
		private HitTestResults _result;
		private DateTime _date;
		private DateTime _endDate;
		private DateTime _exactDate;
		private Item _item;
		private Rectangle _bounds;
		private Rectangle _itemBounds;
		private Rectangle _itemBoundsNoBands;
		private Contact _contact;
		private Resource _resource;
		private Location _location;
		private Task _task;
		private string _text;
		private int _index;
		private bool _shouldStop;
		private bool _testItems;
		private int _listLane;
		#endregion
	}
}
