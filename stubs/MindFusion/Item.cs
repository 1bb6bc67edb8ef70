// Stands in for the scheduling library's items (Item, Appointment) and the recurrence
// exception record: data, change events and XML persistence used by Schedule, Recurrence and
// the Compact views.
using System;
using System.Xml;

namespace MindFusion.Scheduling
{
	public abstract class Item
	{
		private string _id;
		private DateTime _startTime;
		private DateTime _endTime;
		private string _headerText = "";
		private string _descriptionText = "";
		private bool _allDayEvent;
		private bool _visible = true;
		private bool _locked;
		private bool _allowMove = true;
		private bool _allowChangeStart = true;
		private bool _allowChangeEnd = true;
		private int _priority;
		private Location _location;
		private Task _task;
		private ContactCollection _contacts = new ContactCollection();
		private ResourceCollection _resources = new ResourceCollection();
		private Recurrence _recurrence;
		private RecurrenceState _recurrenceState = RecurrenceState.None;
		private int _occurrenceIndex = -1;
		private Reminder _reminder;
		private Style _style = new Style();
		private Style _selectedStyle = new Style();

		protected Item()
		{
			_id = IdGenerator.Generate("ITM");
			_startTime = DateTime.Today;
			_endTime = DateTime.Today;
		}

		public event EventHandler ExceptionCreated;
		public event EventHandler RecurrenceReset;
		public event ItemTimeEventHandler StartTimeChanged;
		public event ItemTimeEventHandler EndTimeChanged;
		public event EventHandler VisualsChanged;

		public string Id
		{
			get { return _id; }
			set { _id = value; }
		}

		public DateTime StartTime
		{
			get { return _startTime; }
			set
			{
				if (_startTime == value)
					return;
				DateTime old = _startTime;
				_startTime = value;
				if (StartTimeChanged != null)
					StartTimeChanged(this, new ItemTimeEventArgs(this, old, value));
			}
		}

		public DateTime EndTime
		{
			get { return _endTime; }
			set
			{
				if (_endTime == value)
					return;
				DateTime old = _endTime;
				_endTime = value;
				if (EndTimeChanged != null)
					EndTimeChanged(this, new ItemTimeEventArgs(this, old, value));
			}
		}

		public string HeaderText
		{
			get { return _headerText; }
			set { _headerText = value; OnVisualsChanged(); }
		}

		public string DescriptionText
		{
			get { return _descriptionText; }
			set { _descriptionText = value; OnVisualsChanged(); }
		}

		public bool AllDayEvent
		{
			get { return _allDayEvent; }
			set { _allDayEvent = value; OnVisualsChanged(); }
		}

		public bool Visible
		{
			get { return _visible; }
			set { _visible = value; OnVisualsChanged(); }
		}

		public bool Locked
		{
			get { return _locked; }
			set { _locked = value; }
		}

		public bool AllowMove
		{
			get { return _allowMove; }
			set { _allowMove = value; }
		}

		public bool AllowChangeStart
		{
			get { return _allowChangeStart; }
			set { _allowChangeStart = value; }
		}

		public bool AllowChangeEnd
		{
			get { return _allowChangeEnd; }
			set { _allowChangeEnd = value; }
		}

		public int Priority
		{
			get { return _priority; }
			set { _priority = value; }
		}

		// Plain items take part in the layout of the views; derived items may opt out.
		public virtual bool AlwaysOnTop { get { return false; } }
		public virtual bool AffectsLayout { get { return true; } }
		public virtual bool IsAffectedByLayout { get { return true; } }
		public virtual bool HideShadow { get { return false; } }
		public virtual bool HideAdornments { get { return false; } }

		public Location Location
		{
			get { return _location; }
			set { _location = value; }
		}

		public Task Task
		{
			get { return _task; }
			set { _task = value; }
		}

		public ContactCollection Contacts
		{
			get { return _contacts; }
		}

		public ResourceCollection Resources
		{
			get { return _resources; }
		}

		public Reminder Reminder
		{
			get { return _reminder; }
			set { _reminder = value; }
		}

		public Style Style
		{
			get { return _style; }
			set { _style = value; OnVisualsChanged(); }
		}

		public Style SelectedStyle
		{
			get { return _selectedStyle; }
			set { _selectedStyle = value; OnVisualsChanged(); }
		}

		public Recurrence Recurrence
		{
			get { return _recurrence; }
			set
			{
				if (_recurrence == value)
					return;
				if (_recurrence != null)
					_recurrence.Reset -= new EventHandler(OnRecurrenceReset);
				_recurrence = value;
				if (_recurrenceState == RecurrenceState.Occurrence || _recurrenceState == RecurrenceState.Exception)
					return;
				_recurrenceState = value != null ? RecurrenceState.Master : RecurrenceState.None;
				if (value != null)
				{
					value.AssociateWith(this);
					value.Reset += new EventHandler(OnRecurrenceReset);
				}
			}
		}

		public RecurrenceState RecurrenceState
		{
			get { return _recurrenceState; }
		}

		public int OccurrenceIndex
		{
			get { return _occurrenceIndex; }
		}

		internal void SetOccurrence(Recurrence recurrence, int index)
		{
			_recurrence = recurrence;
			_occurrenceIndex = index;
			_recurrenceState = RecurrenceState.Occurrence;
		}

		internal void SetException()
		{
			_recurrenceState = RecurrenceState.Exception;
			if (ExceptionCreated != null)
				ExceptionCreated(this, EventArgs.Empty);
		}

		// An occurrence takes the master's data; its times come from the recurrence.
		internal virtual void CopyOccurrenceInternal(Item master)
		{
			_headerText = master._headerText;
			_descriptionText = master._descriptionText;
			_allDayEvent = master._allDayEvent;
			_visible = master._visible;
			_locked = master._locked;
			_priority = master._priority;
			_location = master._location;
			_task = master._task;
			_contacts = master._contacts;
			_resources = master._resources;
			_reminder = master._reminder;
			_style = master._style;
			_selectedStyle = master._selectedStyle;
		}

		private void OnRecurrenceReset(object sender, EventArgs e)
		{
			if (RecurrenceReset != null)
				RecurrenceReset(this, EventArgs.Empty);
		}

		protected void OnVisualsChanged()
		{
			if (VisualsChanged != null)
				VisualsChanged(this, EventArgs.Empty);
		}

		public virtual void SaveTo(XmlElement element, XmlSerializationContext context)
		{
			context.WriteString(_id, "id", element);
			context.WriteDateTime(_startTime, "start", element);
			context.WriteDateTime(_endTime, "end", element);
			context.WriteString(_headerText, "header", element);
			context.WriteString(_descriptionText, "description", element);
			context.WriteBool(_allDayEvent, "allDay", element);
			context.WriteBool(_visible, "visible", element);
			context.WriteBool(_locked, "locked", element);
			context.WriteInt(_priority, "priority", element);
			context.WriteString(_location != null ? _location.Id : "", "location", element);
			context.WriteString(_task != null ? _task.Id : "", "task", element);
			XmlElement contacts = context.AddChildElement("contacts", element);
			foreach (Contact contact in _contacts)
				context.WriteString(contact.Id, "contact", contacts);
			XmlElement resources = context.AddChildElement("resources", element);
			foreach (Resource resource in _resources)
				context.WriteString(resource.Id, "resource", resources);
			context.WriteString(_style.Store(), "style", element);
			context.WriteString(_selectedStyle.Store(), "selectedStyle", element);
			if (_reminder != null)
				_reminder.SaveTo(context.AddChildElement("reminder", element), context);
			// Only a master keeps its recurrence; occurrences are generated again.
			if (_recurrenceState == RecurrenceState.Master)
				_recurrence.SaveTo(context.AddChildElement("recurrence", element), context);
		}

		public virtual void LoadFrom(XmlElement element, XmlSerializationContext context)
		{
			_id = context.ReadString("id", element);
			_startTime = context.ReadDateTime("start", element);
			_endTime = context.ReadDateTime("end", element);
			_headerText = context.ReadString("header", element);
			_descriptionText = context.ReadString("description", element);
			_allDayEvent = context.ReadBool("allDay", element);
			_visible = context.ReadBool("visible", element);
			_locked = context.ReadBool("locked", element);
			_priority = context.ReadInt("priority", element);
			string id = context.ReadString("location", element);
			_location = id == "" ? null : context.Schedule.Locations[id];
			id = context.ReadString("task", element);
			_task = id == "" ? null : context.Schedule.Tasks[id];
			_contacts = new ContactCollection();
			foreach (XmlElement e in Utilities.SelectNodes(element, "contacts/contact"))
				_contacts.Add(context.Schedule.Contacts[e.InnerText]);
			_resources = new ResourceCollection();
			foreach (XmlElement e in Utilities.SelectNodes(element, "resources/resource"))
				_resources.Add(context.Schedule.Resources[e.InnerText]);
			_style = new Style(context.ReadString("style", element));
			_selectedStyle = new Style(context.ReadString("selectedStyle", element));
			XmlElement child = Utilities.SelectSingleNode(element, "reminder");
			if (child != null)
			{
				_reminder = new Reminder();
				_reminder.LoadFrom(child, context);
			}
			child = Utilities.SelectSingleNode(element, "recurrence");
			if (child != null)
			{
				Recurrence recurrence = new Recurrence();
				Recurrence = recurrence;
				recurrence.LoadFrom(child, context);
			}
		}

		[Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
		public virtual void SaveTo(XmlWriter writer, SerializationContext context)
		{
			writer.WriteElementString("id", _id);
			writer.WriteElementString("start", XmlConvert.ToString(_startTime, XmlDateTimeSerializationMode.RoundtripKind));
			writer.WriteElementString("end", XmlConvert.ToString(_endTime, XmlDateTimeSerializationMode.RoundtripKind));
			writer.WriteElementString("header", _headerText);
			writer.WriteElementString("description", _descriptionText);
			writer.WriteElementString("allDay", Converter.FromBoolean(_allDayEvent));
		}

		[Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
		public virtual void LoadFrom(XmlReader reader, SerializationContext context)
		{
			_id = reader.ReadElementString("id");
			_startTime = XmlConvert.ToDateTime(reader.ReadElementString("start"), XmlDateTimeSerializationMode.RoundtripKind);
			_endTime = XmlConvert.ToDateTime(reader.ReadElementString("end"), XmlDateTimeSerializationMode.RoundtripKind);
			_headerText = reader.ReadElementString("header");
			_descriptionText = reader.ReadElementString("description");
			_allDayEvent = Converter.ToBoolean(reader.ReadElementString("allDay"));
		}
	}

	public class Appointment : Item
	{
		public Appointment()
		{
		}
	}

	// An edited or deleted occurrence, kept by its recurrence under the occurrence index.
	public class RecurrenceException
	{
		private Item _item;
		private Recurrence _recurrence;
		private bool _isDeleted;

		public RecurrenceException(Item item, Recurrence recurrence)
		{
			_item = item;
			_recurrence = recurrence;
		}

		public Item Item
		{
			get { return _item; }
		}

		public bool IsDeleted
		{
			get { return _isDeleted; }
		}

		internal void SetDeleted()
		{
			_isDeleted = true;
		}
	}
}
