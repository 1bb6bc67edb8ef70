// Stands in for the scheduling library's tasks, the task and location collections, the
// resources' custom brushes, id generation and the class descriptors of the serialization table.
using System;
using System.Collections;
using System.Xml;

namespace MindFusion.Scheduling
{
	public class Task : Resource
	{
		private DateTime _startDate = DateTime.Today;
		private Reminder _reminder;

		public Task()
		{
			Id = IdGenerator.Generate("TSK");
		}

		public DateTime StartDate
		{
			get { return _startDate; }
			set { _startDate = value; }
		}

		public Reminder Reminder
		{
			get { return _reminder; }
			set { _reminder = value; }
		}

		public override void SaveTo(XmlElement element, XmlSerializationContext context)
		{
			base.SaveTo(element, context);
			context.WriteDateTime(_startDate, "startDate", element);
			if (_reminder != null)
				_reminder.SaveTo(context.AddChildElement("reminder", element), context);
		}

		public override void LoadFrom(XmlElement element, XmlSerializationContext context)
		{
			base.LoadFrom(element, context);
			_startDate = context.ReadDateTime("startDate", element);
			XmlElement reminder = Utilities.SelectSingleNode(element, "reminder");
			_reminder = null;
			if (reminder != null)
			{
				_reminder = new Reminder();
				_reminder.LoadFrom(reminder, context);
			}
		}
	}

	public sealed class TaskCollection : CollectionBase
	{
		public event EventHandler Changed;

		public void Add(Task task)
		{
			List.Add(task);
			OnChanged();
		}

		public new void Clear()
		{
			List.Clear();
			OnChanged();
		}

		public bool Contains(Task task)
		{
			return List.Contains(task);
		}

		public Task this[int index]
		{
			get { return List[index] as Task; }
		}

		public Task this[string id]
		{
			get
			{
				foreach (Task task in List)
					if (task.Id == id)
						return task;
				return null;
			}
		}

		private void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}

	public sealed class LocationCollection : CollectionBase
	{
		public event EventHandler Changed;

		public void Add(Location location)
		{
			List.Add(location);
			OnChanged();
		}

		public new void Clear()
		{
			List.Clear();
			OnChanged();
		}

		public bool Contains(Location location)
		{
			return List.Contains(location);
		}

		public Location this[int index]
		{
			get { return List[index] as Location; }
		}

		public Location this[string id]
		{
			get
			{
				foreach (Location location in List)
					if (location.Id == id)
						return location;
				return null;
			}
		}

		private void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}

	// The two brushes a resource is drawn with in the resource view.
	public class CustomBrushes
	{
		private MindFusion.Drawing.Brush _primaryBrush;
		private MindFusion.Drawing.Brush _secondaryBrush;

		public MindFusion.Drawing.Brush PrimaryBrush
		{
			get { return _primaryBrush; }
			set { _primaryBrush = value; }
		}

		public MindFusion.Drawing.Brush SecondaryBrush
		{
			get { return _secondaryBrush; }
			set { _secondaryBrush = value; }
		}

		internal bool ShouldSerialize()
		{
			return _primaryBrush != null || _secondaryBrush != null;
		}

		internal void Reset()
		{
			_primaryBrush = null;
			_secondaryBrush = null;
		}
	}

	internal static class IdGenerator
	{
		// A prefix and a new GUID: unique within any schedule.
		public static string Generate(string prefix)
		{
			return prefix + Guid.NewGuid().ToString("N");
		}
	}

	internal sealed class ClassDescriptor
	{
		private Type _classType;
		private string _classId;
		private int _classVersion;

		public ClassDescriptor(Type classType, string classId, int classVersion)
		{
			_classType = classType;
			_classId = classId;
			_classVersion = classVersion;
		}

		public Type ClassType { get { return _classType; } }
		public string ClassId { get { return _classId; } }
		public int ClassVersion { get { return _classVersion; } }
	}
}
