// Stands in for the event argument and handler types of the scheduling library that the
// partial copy names: item, resource and serialization events of Schedule and the Calendar's
// events.
using System;

namespace MindFusion.Scheduling
{
	public delegate void ItemEventHandler(object sender, ItemEventArgs e);
	public delegate void ItemTimeEventHandler(object sender, ItemTimeEventArgs e);
	public delegate void ResourceEventHandler(object sender, ResourceEventArgs e);
	public delegate void TaskEventHandler(object sender, TaskEventArgs e);
	public delegate void SerializeTagEventHandler(object sender, SerializeTagEventArgs e);
	public delegate void InstantiateItemEventHandler(object sender, InstantiateItemEventArgs e);
	public delegate void InstantiateResourceEventHandler(object sender, InstantiateResourceEventArgs e);

	public class ItemTimeEventArgs : EventArgs
	{
		private Item _item;
		private DateTime _oldTime;
		private DateTime _newTime;

		internal ItemTimeEventArgs(Item item, DateTime oldTime, DateTime newTime)
		{
			_item = item;
			_oldTime = oldTime;
			_newTime = newTime;
		}

		public Item Item { get { return _item; } }
		public DateTime OldTime { get { return _oldTime; } }
		public DateTime NewTime { get { return _newTime; } }
	}

	public class ResourceEventArgs : EventArgs
	{
		private Resource _resource;

		internal ResourceEventArgs(Resource resource)
		{
			_resource = resource;
		}

		public Resource Resource { get { return _resource; } }
	}

	// A handler sets Item to an instance for a class id that is not registered.
	public class InstantiateItemEventArgs : EventArgs
	{
		private string _classId;
		private Item _item;

		internal InstantiateItemEventArgs(string classId)
		{
			_classId = classId;
		}

		public string ClassId { get { return _classId; } }
		public Item Item { get { return _item; } set { _item = value; } }
	}

	public class InstantiateResourceEventArgs : EventArgs
	{
		private string _classId;
		private Resource _resource;

		internal InstantiateResourceEventArgs(string classId)
		{
			_classId = classId;
		}

		public string ClassId { get { return _classId; } }
		public Resource Resource { get { return _resource; } set { _resource = value; } }
	}
}

namespace MindFusion.Scheduling.Compact
{
	public delegate void DateChangedEventHandler(object sender, DateChangedEventArgs e);

	public class DateChangedEventArgs : EventArgs
	{
		private DateTime _oldDate;
		private DateTime _newDate;

		internal DateChangedEventArgs(DateTime oldDate, DateTime newDate)
		{
			_oldDate = oldDate;
			_newDate = newDate;
		}

		public DateTime OldDate { get { return _oldDate; } }
		public DateTime NewDate { get { return _newDate; } }
	}

	internal class SettingsChangedArgs : EventArgs
	{
		private UpdateType _updateType;
		private CellTypes _cellTypes;

		internal SettingsChangedArgs(UpdateType updateType, CellTypes cellTypes)
		{
			_updateType = updateType;
			_cellTypes = cellTypes;
		}

		internal UpdateType UpdateType { get { return _updateType; } }
		internal CellTypes CellTypes { get { return _cellTypes; } }
	}

	public class ItemModifiedEventArgs : EventArgs
	{
		private Item _item;
		private DateTime _oldStartTime;
		private DateTime _oldEndTime;

		internal ItemModifiedEventArgs(Item item, DateTime oldStartTime, DateTime oldEndTime)
		{
			_item = item;
			_oldStartTime = oldStartTime;
			_oldEndTime = oldEndTime;
		}

		public Item Item { get { return _item; } }
		public DateTime OldStartTime { get { return _oldStartTime; } }
		public DateTime OldEndTime { get { return _oldEndTime; } }
	}

	// Argument types of events that the Calendar stand-in declares but never raises.
	internal class TimeRangeArgs : EventArgs { }
	public class ResourceDateEventArgs : EventArgs { }
	public class RecurringItemConfirmEventArgs : EventArgs { }
	public class ItemSelectionEventArgs : EventArgs { }
	public class ItemMouseEventArgs : EventArgs { }
	public class ItemModifyConfirmEventArgs : EventArgs { }
}
