using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Reflection;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Represents a schedule, consisting of appointments, resources, contacts.
	/// </summary>
	/// <remarks>
	/// To visualize the schedule you need to create a <b>CalendarView</b> control and set
	/// its <b>Schedule</b> property to this schedule. Use a <b>ResourceTimetableView</b> to
	/// display an appointment book or other view that needs a timetable layout of resources.
	/// </remarks>
	public class Schedule : IDisposable
	{
		/// <summary>
		/// Returns the current version number of schedule.
		/// </summary>
		public const int CurrentVersion = 6;

		/// <summary>
		/// Initializes a new instance of the Schedule class.
		/// </summary>
		public Schedule()
		{
			// Built-in types are registered before any schedule is used, so every instance can
			// save and load the standard classes without setup by the caller.
			RegisterNativeClasses();

			_items = new ItemCollection();
			_items.Changed +=new EventHandler(OnItemsChanged);
			_items.ExceptionCreated +=new ItemEventHandler(this.OnItemExceptionCreated);
			_items.RecurrenceReset +=new ItemEventHandler(OnItemRecurrenceReset);
			_items.ItemStartTimeChanged +=new ItemTimeEventHandler(OnItemStartTimeChanged);
			_items.ItemEndTimeChanged +=new ItemTimeEventHandler(OnItemEndTimeChanged);
			_items.ItemVisualsChanged +=new ItemEventHandler(OnItemVisualsChanged);

			// Hidden items have no change handlers attached, so edits to them do not raise
			// Changed.
			_hiddenItems = new ItemCollection();

			_tasks = new TaskCollection();
			_tasks.Changed +=new EventHandler(OnTasksChanged);

			_contacts = new ContactCollection();
			_contacts.Changed +=new EventHandler(OnContactsChanged);

			_resources = new ResourceCollection();
			_resources.Changed +=new EventHandler(OnResourcesChanged);

			_locations = new LocationCollection();
			_locations.Changed +=new EventHandler(OnLocationsChanged);

			_isLoading = false;

			_disableReminders = false;
			// The check interval is in seconds; the timer wants milliseconds, so 30 becomes 30000.
			_remindersCheckInterval = 30;
			_lastCheckStart = DateTime.MinValue;
			_lastCheckEnd = DateTime.MinValue;

			// This is a Windows Forms timer, so ticks, and the reminder events they raise, run on
			// the UI thread.
			_checkTimer = new System.Windows.Forms.Timer();
			_checkTimer.Interval = (_remindersCheckInterval * 1000);
			_checkTimer.Tick +=new EventHandler(OnCheckTimer);
			_checkTimer.Enabled = true;
		}

		private static void RegisterNativeClasses()
		{
			// Each built-in type is checked first because registering it a second time throws.
			// Many schedules may be created, and each one calls this.
			lock (_typeTable)
			{
				if (!_typeTable.Contains(typeof(Appointment)))
				{
					// These ids are the ones UnregisterClass refuses to remove. Files store them
					// as classId values.
					RegisterItemClass(typeof(Appointment), "std:appointment", 1);
				}
				if (!_typeTable.Contains(typeof(Resource)))
				{
					RegisterResourceClass(typeof(Resource), "std:resource", 1);
				}
				if (!_typeTable.Contains(typeof(Contact)))
				{
					RegisterResourceClass(typeof(Contact), "std:contact", 1);
				}
				if (!_typeTable.Contains(typeof(Location)))
				{
					RegisterResourceClass(typeof(Location), "std:location", 1);
				}
				if (!_typeTable.Contains(typeof(Task)))
				{
					RegisterResourceClass(typeof(Task), "std:task", 1);
				}
			}
		}

		/// <summary>
		/// Releases all internal system resources used by the schedule.
		/// </summary>
		public void Dispose()
		{
			// The timer is stopped before disposal, so no further ticks raise reminder events.
			_checkTimer.Enabled = false;
			_checkTimer.Dispose();
		}

		/// <summary>
		/// Saves the schedule into an XML file.
		/// </summary>
		/// <param name="fileName">The name of the file to save the schedule to.</param>
		/// <overloads>Overload list for the Schedule.SaveTo method.</overloads>
		public void SaveTo(string fileName)
		{
			XmlDocument document = new XmlDocument();
			SaveToXml(document);
			document.Save(fileName);
		}

		/// <summary>
		/// Loads the schedule from an XML file.
		/// </summary>
		/// <param name="fileName">The name of the file to load the schedule from.</param>
		public void LoadFrom(string fileName)
		{
			XmlDocument document = new XmlDocument();
			// With no resolver, loading does not fetch external DTDs or entities that the file
			// refers to.
			document.XmlResolver = null;
			document.Load(fileName);
			LoadFromXml(document);
		}

		/// <summary>
		/// Saves the schedule into the specified System.Xml.XmlDocument.
		/// </summary>
		/// <param name="document">An System.Xml.XmlDocument containing the state of the schedule.</param>
		public void SaveToXml(XmlDocument document)
		{
			// The version is written as a root attribute. This is the form LoadFromXml checks
			// first.
			XmlElement root = document.CreateElement("schedule");
			root.SetAttribute("version", Convert.FromInt32(CurrentVersion));

			document.AppendChild(root);

			XmlSerializationContext context = new XmlSerializationContext(
				this, document);

			XmlElement elem = context.AddChildElement("contacts", root);
			foreach (Contact contact in _contacts)
				context.SaveResource(contact, elem, "contact");

			elem = context.AddChildElement("resources", root);
			foreach (Resource resource in _resources)
				context.SaveResource(resource, elem, "resource");

			elem = context.AddChildElement("locations", root);
			foreach (Location location in _locations)
				context.SaveResource(location, elem, "location");

			elem = context.AddChildElement("tasks", root);
			foreach (Task task in _tasks)
				context.SaveResource(task, elem, "task");

			elem = context.AddChildElement("items", root);
			foreach (Item item in _items)
				context.SaveItem(item, elem, "item");

			// Brushes are collected while saving the items above, so they must be written after
			// those items.
			elem = context.AddChildElement("references", root);
			context.WriteBrushes(elem);

			// An empty appendix element is always written.
			context.AddChildElement("appendix", root);
		}

		/// <summary>
		/// Saves the schedule using the specified System.Xml.XmlWriter.
		/// </summary>
		/// <param name="writer">An System.Xml.XmlWriter used when saving the schedule data.</param>
		/// <param name="document">
		/// True to output contents form the beginning of the file;
		/// false to output inside some existing root element.
		/// </param>
		[Obsolete( "Use the SaveToXml method." )]
		public void SaveTo(XmlWriter writer, bool document)
		{
			if (document)
				writer.WriteStartDocument();

			writer.WriteStartElement("schedule");

			writer.WriteElementString("version", Convert.FromInt32(CurrentVersion));

			writer.WriteStartElement("types");			
			// The type table is written first so that a reader can reject unknown class ids before
			// reading any content.
			writer.WriteElementString("count", Convert.FromInt32(_typeTable.Count));						
			foreach (ClassDescriptor desc in _typeTable.Values)
			{
				writer.WriteElementString("classId", desc.ClassId);
				writer.WriteElementString("classVersion", Convert.FromInt32(desc.ClassVersion));
			}
			writer.WriteEndElement();

			SerializationContext context = new SerializationContext(this);

			writer.WriteStartElement("contacts");			
			writer.WriteElementString("count", Convert.FromInt32(_contacts.Count));

			foreach (Contact contact in _contacts)
			{
				writer.WriteStartElement("contact");	

				Type type = contact.GetType();
				// Every stored object must have a registered type, otherwise its classId cannot be
				// written.
				if (!_typeTable.ContainsKey(type))
					throw new InvalidOperationException("The class " + type.Name +
						" is not registered for serialization.");

				ClassDescriptor desc = (ClassDescriptor)_typeTable[type];
				writer.WriteAttributeString("classId", desc.ClassId);

				// save generic item fields
				contact.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();

			writer.WriteStartElement("resources");
			writer.WriteElementString("count", Convert.FromInt32(_resources.Count));

			foreach (Resource resource in _resources)
			{
				writer.WriteStartElement("resource");	

				Type type = resource.GetType();
				if (!_typeTable.ContainsKey(type))
					throw new InvalidOperationException("The class " + type.Name +
						" is not registered for serialization.");

				ClassDescriptor desc = (ClassDescriptor)_typeTable[type];
				writer.WriteAttributeString("classId", desc.ClassId);

				// save generic item fields
				resource.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();

			writer.WriteStartElement("locations");			
			writer.WriteElementString("count", Convert.FromInt32(_locations.Count));

			foreach (Location location in _locations)
			{
				writer.WriteStartElement("location");	

				Type type = location.GetType();
				if (!_typeTable.ContainsKey(type))
					throw new InvalidOperationException("The class " + type.Name +
						" is not registered for serialization.");

				ClassDescriptor desc = (ClassDescriptor)_typeTable[type];
				writer.WriteAttributeString("classId", desc.ClassId);

				// save generic resource fields
				location.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();

			writer.WriteStartElement("tasks");			
			writer.WriteElementString("count", Convert.FromInt32(_tasks.Count));

			foreach (Task task in _tasks)
			{
				writer.WriteStartElement("task");	

				Type type = task.GetType();
				if (!_typeTable.ContainsKey(type))
					throw new InvalidOperationException("The class " + type.Name +
						" is not registered for serialization.");

				ClassDescriptor desc = (ClassDescriptor)_typeTable[type];
				writer.WriteAttributeString("classId", desc.ClassId);

				// save generic tx fields
				task.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();

			writer.WriteStartElement("items");			
			writer.WriteElementString("count", Convert.FromInt32(_items.Count));

			foreach (Item item in _items)
			{
				writer.WriteStartElement("item");

				Type type = item.GetType();
				if (!_typeTable.ContainsKey(type))
					throw new InvalidOperationException("The class " + type.Name +
						" is not registered for serialization.");

				ClassDescriptor desc = (ClassDescriptor)_typeTable[type];
				writer.WriteAttributeString("classId", desc.ClassId);

				// save generic item fields
				item.SaveTo(writer, context);

				writer.WriteEndElement();
			}
			writer.WriteEndElement();

			writer.WriteEndElement();

			if (document)
				writer.WriteEndDocument();

			writer.Flush();
		}

		/// <summary>
		/// Loads the schedule from the specified System.Xml.XmlDocument.
		/// </summary>
		/// <param name="document">An System.Xml.XmlDocument containing saved schedule states.</param>
		public void LoadFromXml(XmlDocument document)
		{
			// While _isLoading is set, the collection Changed handlers stay silent. Clearing and
			// refilling every collection therefore raises one Changed event from the finally
			// block, not one per element.
			_isLoading = true;
			try
			{
				XmlElement root = Utilities.SelectSingleNode(document, "schedule");
				// Newer files keep the version as a root attribute; older ones keep it in a child
				// element. Either form is read.
				int version = 1;

				// newer versions hold this in an attribute of the root
				if (!root.HasAttribute("version"))
				{
					XmlElement elem = Utilities.SelectSingleNode(root, "version");
					version = Converter.ToInt32(elem.InnerText);
				}
				else
					version = Converter.ToInt32(root.GetAttribute("version"));

				// Only versions 4 up to CurrentVersion are accepted by this loader. Anything else
				// is rejected before any collection is cleared.
				if (version > CurrentVersion || version <= 3)
					throw new Exception("Unsupported schedule version.");

				XmlSerializationContext context = new XmlSerializationContext(
					this, version, document);

				// Brushes are read before any resource or item. This makes them available when the
				// elements that use them are loaded.
				XmlElement references = Utilities.SelectSingleNode(root, "references");
				if (references != null)
					context.ReadBrushes(references);

				// Contacts, resources, locations and tasks are loaded before items, so the items
				// can resolve references to them. SaveToXml writes them in the same order.
				_contacts.Clear();
				foreach (XmlElement elem in Utilities.SelectNodes(root, "contacts/contact"))
				{
					// The as cast gives null when the loaded resource is of another type, and that
					// null is what gets added.
					_contacts.Add(context.LoadResource(elem) as Contact);
				}

				_resources.Clear();
				foreach (XmlElement elem in Utilities.SelectNodes(root, "resources/resource"))
				{
					_resources.Add(context.LoadResource(elem));
				}

				_locations.Clear();
				foreach (XmlElement elem in Utilities.SelectNodes(root, "locations/location"))
				{
					_locations.Add(context.LoadResource(elem) as Location);
				}

				_tasks.Clear();
				foreach (XmlElement elem in Utilities.SelectNodes(root, "tasks/task"))
				{
					_tasks.Add(context.LoadResource(elem) as Task);
				}

				_items.Clear();
				foreach (XmlElement elem in Utilities.SelectNodes(root, "items/item"))
				{
					_items.Add(context.LoadItem(elem));
				}
			}
			finally
			{
				// This runs even when loading throws. The flag is always reset, and listeners are
				// told that the collections may now be partly cleared or partly filled.
				_isLoading = false;
				OnChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Loads the schedule using the specified System.Xml.XmlReader.
		/// </summary>
		/// <param name="reader">An System.Xml.XmlReader containing saved schedule states.</param>
		[Obsolete( "Use the LoadFromXml method." )]
		public void LoadFrom(XmlReader reader)
		{
			_isLoading = true;
			try
			{
				reader.MoveToContent();

				reader.ReadStartElement("schedule");

				int version = Convert.ToInt32(reader.ReadElementString("version"));
				if (version > CurrentVersion)
					throw new Exception("Unsupported schedule version.");

				Hashtable versions = new Hashtable();

				reader.ReadStartElement("types");
				int count = Convert.ToInt32(reader.ReadElementString("count"));
				// The type list is read only to check that every class id in the file is known.
				// The versions gathered here are not used further in this method.
				for (int i=0; i<count; ++i)
				{
					string classId = reader.ReadElementString("classId");
					int classVersion = Convert.ToInt32(reader.ReadElementString("classVersion"));
					if (!_clsidTable.ContainsKey(classId))
						throw new InvalidOperationException("Unknown class id: " + classId);
					
					versions.Add(classId, classVersion);
				}
				reader.ReadEndElement();

				SerializationContext context = new SerializationContext(this, version);

				_contacts.Clear();
				reader.ReadStartElement("contacts");
				count = Convert.ToInt32(reader.ReadElementString("count"));
				for (int i=0; i<count; ++i)
				{
					Contact contact = null;
					// From version 3 on, each element carries a classId attribute naming the
					// concrete class to construct. Earlier files always produce the base type.
					if (version >= 3)
					{
						string cls = reader.GetAttribute("classId");
						if (!_clsidTable.ContainsKey(cls))
							throw new InvalidOperationException("The class " + cls +
								" is not registered for serialization.");

						ClassDescriptor desc = (ClassDescriptor)_clsidTable[cls];
						contact = (Contact)(desc.ClassType.GetConstructor(new Type[] {}).Invoke(null));
					}
					else
						contact = new Contact();

					reader.ReadStartElement("contact");

					contact.LoadFrom(reader, context);
					_contacts.Add(contact);

					reader.ReadEndElement();
				}
				reader.ReadEndElement();


				_resources.Clear();
				// Files before version 2 have no resources section, so that section is skipped.
				if (version >= 2)
				{
					reader.ReadStartElement("resources");
					count = Convert.ToInt32(reader.ReadElementString("count"));
					for (int i=0; i<count; ++i)
					{
						Resource resource = null;
						if (version >= 3)
						{
							string cls = reader.GetAttribute("classId");
							if (!_clsidTable.ContainsKey(cls))
								throw new InvalidOperationException("The class " + cls +
									" is not registered for serialization.");

							ClassDescriptor desc = (ClassDescriptor)_clsidTable[cls];
							resource = (Resource)(desc.ClassType.GetConstructor(new Type[] {}).Invoke(null));
						}
						else
							resource = new Resource();

						reader.ReadStartElement("resource");

						resource.LoadFrom(reader, context);
						_resources.Add(resource);

						reader.ReadEndElement();
					}
					reader.ReadEndElement();
				}

				_locations.Clear();
				reader.ReadStartElement("locations");
				count = Convert.ToInt32(reader.ReadElementString("count"));
				for (int i=0; i<count; ++i)
				{
					Location location = null;
					if (version >= 3)
					{
						string cls = reader.GetAttribute("classId");
						if (!_clsidTable.ContainsKey(cls))
							throw new InvalidOperationException("The class " + cls +
								" is not registered for serialization.");

						ClassDescriptor desc = (ClassDescriptor)_clsidTable[cls];
						location = (Location)(desc.ClassType.GetConstructor(new Type[] {}).Invoke(null));
					}
					else
						location = new Location();

					reader.ReadStartElement("location");

					location.LoadFrom(reader, context);
					_locations.Add(location);

					reader.ReadEndElement();
				}
				reader.ReadEndElement();

				_tasks.Clear();
				reader.ReadStartElement("tasks");
				count = Convert.ToInt32(reader.ReadElementString("count"));
				for (int i=0; i<count; ++i)
				{
					Task task = null;
					if (version >= 3)
					{
						string cls = reader.GetAttribute("classId");
						if (!_clsidTable.ContainsKey(cls))
							throw new InvalidOperationException("The class " + cls +
								" is not registered for serialization.");

						ClassDescriptor desc = (ClassDescriptor)_clsidTable[cls];
						task = (Task)(desc.ClassType.GetConstructor(new Type[] {}).Invoke(null));
					}
					else
						task = new Task();

					reader.ReadStartElement("task");

					task.LoadFrom(reader, context);
					_tasks.Add(task);

					reader.ReadEndElement();
				}
				reader.ReadEndElement();

				_items.Clear();
				reader.ReadStartElement("items");
				count = Convert.ToInt32(reader.ReadElementString("count"));
				for (int i=0; i<count; ++i)
				{
					// The attribute must be read before ReadStartElement, because that call moves
					// the reader past the element's attributes.
					string cls = reader.GetAttribute("classId");
					reader.ReadStartElement("item");

					if (!_clsidTable.ContainsKey(cls))
						throw new InvalidOperationException("The class " + cls +
							" is not registered for serialization.");

					ClassDescriptor desc = (ClassDescriptor)_clsidTable[cls];
					Item item = (Item)(desc.ClassType.GetConstructor(new Type[] {}).Invoke(null));

					item.LoadFrom(reader, context);
					_items.Add(item);

					reader.ReadEndElement();
				}
				reader.ReadEndElement();

				reader.ReadEndElement();
			}
			finally
			{
				_isLoading = false;
				OnChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Saves the schedule in an System.String.
		/// </summary>
		/// <returns>A System.String containing the saved schedule.</returns>
		public string SaveToString()
		{
			XmlDocument document = new XmlDocument();
			SaveToXml(document);

			MemoryStream stream = new MemoryStream();
			document.Save(stream);

			// The stream must be rewound before reading, or ReadToEnd returns nothing. The bytes
			// are decoded as UTF-8, the encoding document.Save writes.
			stream.Position = 0;
			StreamReader reader = new StreamReader(stream, System.Text.Encoding.UTF8);

			return reader.ReadToEnd();
		}

		/// <summary>
		/// Loads the schedule from an System.String.
		/// </summary>
		/// <param name="content">The string containing a saved schedule.</param>
		public void LoadFromString(string content)
		{
			XmlDocument document = new XmlDocument();
			// The resolver is cleared here for the same reason as in LoadFrom.
			document.XmlResolver = null;
			document.LoadXml(content);
			LoadFromXml(document);
		}

		/// <summary>
		/// Registers a new item type for serialization and deserialization.
		/// </summary>
		/// <param name="itemClass">The type of item to register.</param>
		/// <param name="classId">The unique id for the new type.</param>
		/// <param name="classVersion">The version number of the new type.</param>
		/// <remarks>
		/// <para>
		/// When you save or load a schedule, all item types must be registered for serialization.
		/// MindFusion.Scheduling automatically registers all builtin classes.
		/// For the other classes, such as the classes derived from Appointment,
		/// use a static (Shared in Visual Basic) constructor to call this method.
		/// You could use System.Reflection.Assembly.GetCustomAttributes on your item class to
		/// extract the id and version.
		/// </para>
		/// <para>
		/// Owner drawn items that will use features like headers, custom header drawing, content templates,
		/// MultiblockLayout etc. are stored as the base item type in order to keep the schedule xml small
		/// and improve performance. When Schedule.LoadFrom is called instance of the original class 
		/// cannot be retrieved. If the item needs to retain its original type all of its members should
		/// be marked with IntegratePropertyAttribute.
		/// </para>
		/// </remarks>
		public static void RegisterItemClass(Type itemClass, string classId, int classVersion)
		{
			lock (typeof(Schedule))
			{
				// A parameterless constructor is required because loading creates instances
				// through GetConstructor with an empty type list.
				if (itemClass.GetConstructor(new Type[] {}) == null)
					throw new ArgumentException("The specified type does not provide " +
						"parameterless constructor. Ensure your derived class exposes " +
						"constructor with no arguments.");

				// Both tables must stay one-to-one. A type or id that is already present is
				// rejected, so the two maps never disagree.
				if (_typeTable.Contains(itemClass))
					throw new InvalidOperationException("The specified type is already " +
						"registered. Use UnregisterClass to unregister previously registered types.");

				if (_clsidTable.Contains(classId))
					throw new InvalidOperationException("The specified class id is already registered. " +
						"Use UnregisterClass to unregister previously registered classes.");

				// The same descriptor goes into both tables, so lookup works by type when saving
				// and by id when loading.
				ClassDescriptor desc = new ClassDescriptor(itemClass, classId, classVersion);
				_typeTable.Add(itemClass, desc);
				_clsidTable.Add(classId, desc);
			}
		}

		/// <summary>
		/// Registers a new resource type for serialization and deserialization.
		/// </summary>
		/// <param name="resourceClass">The type of resource to register.</param>
		/// <param name="classId">The unique id for the new type.</param>
		/// <param name="classVersion">The version number of the new type.</param>
		public static void RegisterResourceClass(Type resourceClass, string classId, int classVersion)
		{
			lock (typeof(Schedule))
			{
				// Resources are created the same way on load, so they need the same parameterless
				// constructor.
				if (resourceClass.GetConstructor(new Type[] {}) == null)
					throw new ArgumentException("The specified type does not provide parameterless " +
						"constructor. Ensure your derived class exposes constructor with no arguments.");

				if (_typeTable.Contains(resourceClass))
					throw new InvalidOperationException("The specified type is already registered. " +
						"Use UnregisterClass to unregister previously registered types.");

				if (_clsidTable.Contains(classId))
					throw new InvalidOperationException("The specified class id is already registered. " +
						"Use UnregisterClass to unregister previously registered classes.");

				ClassDescriptor desc = new ClassDescriptor(resourceClass, classId, classVersion);
				_typeTable.Add(resourceClass, desc);
				_clsidTable.Add(classId, desc);
			}
		}

		/// <summary>
		/// Unregisters the specified item or resource class in the serialization window.
		/// </summary>
		/// <param name="classType">The type of class to unregister.</param>
		public static void UnregisterClass(Type classType)
		{
			if (!_typeTable.Contains(classType))
				throw new InvalidOperationException("The specified type is not registered.");

			// The built-in classes stay registered so that every schedule can always read and
			// write them.
			if (classType == typeof(Appointment) ||
				classType == typeof(Resource) ||
				classType == typeof(Contact) ||
				classType == typeof(Location) ||
				classType == typeof(Task))
				throw new InvalidOperationException("Standard item and resource classes cannot be unregistered.");

			ClassDescriptor desc = _typeTable[classType] as ClassDescriptor;
			// Both entries are removed through the descriptor, which keeps the type and id tables
			// consistent.
			_typeTable.Remove(desc.ClassType);
			_clsidTable.Remove(desc.ClassId);
		}

		/// <summary>
		/// Unregisters the specified item or resource class in the serialization window.
		/// </summary>
		/// <param name="classId">The id of the class to unregister.</param>
		public static void UnregisterClass(string classId)
		{
			if (!_clsidTable.Contains(classId))
				throw new InvalidOperationException("A type with the specified id is not registered.");

			// The standard ids are protected just as the standard types are in the other overload.
			if (classId == "std:appointment" ||
				classId == "std:resource" ||
				classId == "std:contact" ||
				classId == "std:location" ||
				classId == "std:task")
				throw new InvalidOperationException("Standard item and resource classes cannot be unregistered.");

			ClassDescriptor desc = _clsidTable[classId] as ClassDescriptor;
			_typeTable.Remove(desc.ClassType);
			_clsidTable.Remove(desc.ClassId);
		}

		/// <summary>
		/// Returns true if the specified class type has been registered previously.
		/// </summary>
		/// <param name="classType">The type to test.</param>
		/// <returns>A System.Boolean.</returns>
		public static bool IsClassRegistered(Type classType)
		{
			return _typeTable.Contains(classType);
		}

		/// <summary>
		/// Returns true if the specified class id has been registered previously.
		/// </summary>
		/// <param name="classId">The id of the class to test.</param>
		/// <returns>A System.Boolean.</returns>
		public static bool IsClassRegistered(string classId)
		{
			return _clsidTable.Contains(classId);
		}

		internal Item RaiseInstantiateItem(string classId)
		{
			InstantiateItemEventArgs args = new InstantiateItemEventArgs(classId);
			OnInstantiateItem(args);

			// This is null unless an InstantiateItem handler supplied an item.
			return args.Item;
		}

		internal Resource RaiseInstantiateResource(string classId)
		{
			InstantiateResourceEventArgs args = new InstantiateResourceEventArgs(classId);
			OnInstantiateResource(args);

			return args.Resource;
		}

		internal bool RaiseSerializeTag(object item, object tagValue, XmlElement element,
			XmlSerializationContext context)
		{
			SerializeTagEventArgs args = new SerializeTagEventArgs(
				item, tagValue, element, context);

			OnSerializeTag(args);
			return args.Handled;
		}

		internal bool RaiseDeserializeTag(object item, ref object tagValue, XmlElement element,
			XmlSerializationContext context)
		{
			SerializeTagEventArgs args = new SerializeTagEventArgs(
				item, tagValue, element, context);

			OnDeserializeTag(args);
			// A handler may replace the tag. The value left in args is passed back through the ref
			// parameter even when Handled is false.
			tagValue = args.Tag;
			return args.Handled;
		}

		/// <summary>
		/// Removes all items, resources and contacts from the schedule.
		/// </summary>
		public void Clear()
		{
			// Each collection clear raises its own Changed event, so listeners may be notified up
			// to five times.
			_items.Clear();
			_tasks.Clear();
			_locations.Clear();
			_contacts.Clear();
			_resources.Clear();
		}


		internal static Hashtable TypeTable
		{
			get { return _typeTable; }
		}

		internal static Hashtable ClsidTable
		{
			get { return _clsidTable; }
		}



		static Hashtable _typeTable = new Hashtable();
		static Hashtable _clsidTable = new Hashtable();



		/// <summary>
		/// Occurs when the schedule has been modified.
		/// </summary>
		public event EventHandler Changed;

		/// <summary>
		/// Used internally to notify of modifications.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		private void OnChanged(EventArgs e)
		{
			// Changed is raised with EventArgs.Empty whatever argument is passed in.
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}

		private void OnItemsChanged(object sender, EventArgs e)
		{
			// These handlers are silenced during loading, so that LoadFromXml can raise a single
			// Changed event at the end.
			if (!_isLoading)
				OnChanged(EventArgs.Empty);
		}

		private void OnTasksChanged(object sender, EventArgs e)
		{
			if (!_isLoading)
				OnChanged(EventArgs.Empty);
		}

		private void OnContactsChanged(object sender, EventArgs e)
		{
			if (!_isLoading)
				OnChanged(EventArgs.Empty);
		}

		private void OnResourcesChanged(object sender, EventArgs e)
		{
			if (!_isLoading)
				OnChanged(EventArgs.Empty);
		}

		private void OnLocationsChanged(object sender, EventArgs e)
		{
			if (!_isLoading)
				OnChanged(EventArgs.Empty);
		}


		/// <summary>
		/// Occurs when the reminder of an item is triggered.
		/// </summary>
		public event ItemEventHandler ItemReminderTriggered;

		/// <summary>
		/// Used internally to notify of triggered reminders.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnItemReminderTriggered(ItemEventArgs e)
		{
			if (ItemReminderTriggered != null)
				ItemReminderTriggered(this, e);
		}

		/// <summary>
		/// Occurs when the end time reminder of an item is triggered.
		/// </summary>
		public event ItemEventHandler ItemEndTimeTriggered;

		/// <summary>
		/// Used internally to notify of triggered end time reminders.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnItemEndTimeTriggered(ItemEventArgs e)
		{
			if (ItemEndTimeTriggered != null)
				ItemEndTimeTriggered(this, e);
		}

		/// <summary>
		/// Occurs when the reminder of a task is triggered.
		/// </summary>
		public event TaskEventHandler TaskReminderTriggered;

		/// <summary>
		/// Used internally to notify of triggered task reminders.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnTaskReminderTriggered(TaskEventArgs e)
		{
			if (TaskReminderTriggered != null)
				TaskReminderTriggered(this, e);
		}

		/// <summary>
		/// Occurs when an occurrence exception is created.
		/// </summary>
		public event ItemEventHandler ExceptionCreated;

		/// <summary>
		/// Used internally to notify of created occurrence exceptions.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnExceptionCreated(ItemEventArgs e)
		{
			if (ExceptionCreated != null)
				ExceptionCreated(this, e);
		}

		/// <summary>
		/// Occurs when the recurrence is reset.
		/// </summary>
		public event ItemEventHandler RecurrenceReset;

		/// <summary>
		/// Used internally to notify of reset recurrences.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnRecurrenceReset(ItemEventArgs e)
		{
			if (RecurrenceReset != null)
				RecurrenceReset(this, e);

		}

		/// <summary>
		/// Occurs when the start time of an item has changed.
		/// </summary>
		public event ItemTimeEventHandler ItemStartTimeChanged;

		/// <summary>
		/// Used internally to notify of item start time changes.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnItemStartTimeChanged(ItemTimeEventArgs e)
		{
			if (ItemStartTimeChanged != null)
				ItemStartTimeChanged(this, e);
		}

		/// <summary>
		/// Occurs when the end time of an item has changed.
		/// </summary>
		public event ItemTimeEventHandler ItemEndTimeChanged;

		/// <summary>
		/// Used internally to notify of item end time changes.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnItemEndTimeChanged(ItemTimeEventArgs e)
		{
			if (ItemEndTimeChanged != null)
				ItemEndTimeChanged(this, e);
		}

		/// <summary>
		/// Occurs when one of the visual properties of an item changes.
		/// </summary>
		public event ItemEventHandler ItemVisualsChanged;

		/// <summary>
		/// Used internally to notify of item visual properties changes.
		/// </summary>
		/// <param name="e">Carries information about event.</param>
		protected virtual void OnItemVisualsChanged(ItemEventArgs e)
		{
			if (ItemVisualsChanged != null)
				ItemVisualsChanged(this, e);
		}

		/// <summary>
		/// Called when one of the visual properties of an item changes.
		/// </summary>
		/// <param name="sender">The sender of the event.</param>
		/// <param name="e">Carries information about event.</param>
		private void OnItemVisualsChanged(object sender, ItemEventArgs e)
		{
			OnItemVisualsChanged( e );
		}

		/// <summary>
		/// Called when an item exception is created.
		/// </summary>
		/// <param name="sender">Probably the item where the exception occurs.</param>
		/// <param name="e">Evnt arguments for this event type.</param>
		private void OnItemExceptionCreated(object sender, ItemEventArgs e)
		{
			OnExceptionCreated( e );
		}

		/// <summary>
		/// Called when an item occurrence is reset.
		/// </summary>
		/// <param name="sender">Probably the item where the occurrence is reset.</param>
		/// <param name="e">Evnt arguments for this event type.</param>
		private void OnItemRecurrenceReset(object sender, ItemEventArgs e)
		{
			OnRecurrenceReset( e );
		}

		/// <summary>
		/// Called when an item start time changes.
		/// </summary>
		/// <param name="sender">Probably the item where the time change occurs.</param>
		/// <param name="e">Evnt arguments for this event type.</param>
		private void OnItemStartTimeChanged(object sender, ItemTimeEventArgs e)
		{
			OnItemStartTimeChanged( e );
		}

		/// <summary>
		/// Called when an item end time changes.
		/// </summary>
		/// <param name="sender">Probably the item where the time change occurs.</param>
		/// <param name="e">Evnt arguments for this event type.</param>
		private void OnItemEndTimeChanged(object sender, ItemTimeEventArgs e)
		{
			OnItemEndTimeChanged( e );
		}

		/// <summary>
		/// Occurs when an instance of some item class needs to be created.
		/// </summary>
		public event InstantiateItemEventHandler InstantiateItem;

		/// <summary>
		/// Raises the InstantiateItem event.
		/// </summary>
		/// <param name="e">The event data for this event type.</param>
		protected virtual void OnInstantiateItem(InstantiateItemEventArgs e)
		{
			if (InstantiateItem != null)
				InstantiateItem(this, e);
		}

		/// <summary>
		/// Occurs when an instance of some resource class needs to be created.
		/// </summary>
		public event InstantiateResourceEventHandler InstantiateResource;

		/// <summary>
		/// Raises the InstantiateResource event.
		/// </summary>
		/// <param name="e">The event data for this event type.</param>
		protected virtual void OnInstantiateResource(InstantiateResourceEventArgs e)
		{
			if (InstantiateResource != null)
				InstantiateResource(this, e);
		}

		/// <summary>
		/// Occurs when an item or a resource is serialized and there is
		/// a tag that needs serialization.
		/// </summary>
		public event SerializeTagEventHandler SerializeTag;

		/// <summary>
		/// Raises the SerializeTag event.
		/// </summary>
		/// <param name="e">The event data for this event type.</param>
		protected virtual void OnSerializeTag(SerializeTagEventArgs e)
		{
			if (SerializeTag != null)
				SerializeTag(this, e);
		}

		/// <summary>
		/// Occurs when an item or a resource is deserialized and there is
		/// an element left by the SerializeTag event.
		/// </summary>
		public event SerializeTagEventHandler DeserializeTag;

		/// <summary>
		/// Raises the DeserializeTag event.
		/// </summary>
		/// <param name="e">The event data for this event type.</param>
		protected virtual void OnDeserializeTag(SerializeTagEventArgs e)
		{
			if (DeserializeTag != null)
				DeserializeTag(this, e);
		}


		/// <summary>
		/// Returns all items that occur between the specified time values.
		/// </summary>
		/// <remarks>
		/// This method will use AppearancePolicy to build its results.
		/// It will also return occurrence items of recurring appointments, thus its
		/// performance is directly related to the value of the AppearancePolicy property.
		/// </remarks>
		/// <param name="startTime">First time point.</param>
		/// <param name="endTime">Second time point.</param>
		/// <returns>
		/// A collection of all items that fall in the specified time interval.
		/// </returns>
		public ItemCollection GetAllItems(DateTime startTime, DateTime endTime)
		{
			return ItemFinder.GetAllItems(_items, startTime, endTime);
		}

		/// <summary>
		/// Returns all items that occur between the specified time values and are
		/// assigned the specified contact.
		/// </summary>
		/// <param name="startDate">First time point.</param>
		/// <param name="endDate">Second time point.</param>
		/// <param name="contact">Contact to look for references with.</param>
		/// <returns></returns>
		public ItemCollection GetAllItems(DateTime startDate, DateTime endDate, Contact contact)
		{
			return ItemFinder.GetAllItems(_items, startDate, endDate, contact);
		}

		/// <summary>
		/// Returns all items that occur between the specified time values and are
		/// assigned the specified resource.
		/// </summary>
		/// <param name="startDate">First time point.</param>
		/// <param name="endDate">Second time point.</param>
		/// <param name="resource">Resource to look for references with.</param>
		/// <returns></returns>
		public ItemCollection GetAllItems(DateTime startDate, DateTime endDate, Resource resource)
		{
			return ItemFinder.GetAllItems(_items, startDate, endDate, resource);
		}

		/// <summary>
		/// Returns all items that occur between the specified time values and are
		/// assigned the specified location.
		/// </summary>
		/// <param name="startDate">First time point.</param>
		/// <param name="endDate">Second time point.</param>
		/// <param name="location">Resource to look for references with.</param>
		/// <returns></returns>
		public ItemCollection GetAllItems(DateTime startDate, DateTime endDate, Location location)
		{
			return ItemFinder.GetAllItems(_items, startDate, endDate, location);
		}

		/// <summary>
		/// Returns all items that occur between the specified time values and are
		/// assigned the specified task.
		/// </summary>
		/// <param name="startDate">First time point.</param>
		/// <param name="endDate">Second time point.</param>
		/// <param name="task">Resource to look for references with.</param>
		/// <returns></returns>
		public ItemCollection GetAllItems(DateTime startDate, DateTime endDate, Task task)
		{
			return ItemFinder.GetAllItems(_items, startDate, endDate, task);
		}


		/// <summary>
		/// Retrieves a collection of all items that need reminding of.
		/// </summary>
		/// <returns>A collection of items.</returns>
		public ItemCollection GetItemsToRemindOf()
		{
			return GetItemsToRemindOf(DateTime.Now);
		}

		/// <summary>
		/// Returns a collection of all items that need reminding of.
		/// In recurrence items this method will only return occurrence items
		/// not the recurrence masters.
		/// </summary>
		/// <param name="time">Current time.</param>
		/// <returns>A collection of items.</returns>
		public ItemCollection GetItemsToRemindOf(DateTime time)
		{
			// A 2-minute window is centred on the given time: one minute before and one after. For
			// 10:00 it spans 9:59 to 10:01.
			DateTime start = time - TimeSpans.Minute;
			DateTime end = time + TimeSpans.Minute;

			return GetItemsToRemindOf(start, end);
		}

		/// <summary>
		/// Returns a collection of all items that need reminding of.
		/// In recurrence items this method will only return occurrence items
		/// not the recurrence masters.
		/// </summary>
		/// <param name="start">Start of reminder interval.</param>
		/// <param name="end">End of reminder interval.</param>
		/// <returns>A collection of items.</returns>
		public ItemCollection GetItemsToRemindOf(DateTime start, DateTime end)
		{
			// ItemCollection(true) is used for all result and temporary lists built here, none of
			// which is the schedule's own collection.
			ItemCollection result = new ItemCollection(true);

			foreach (Item item in _items)
			{
				// Recurrence masters are never returned themselves, only their generated
				// occurrences. For occurrences, only leading reminders are tested.
				if (item.RecurrenceState == RecurrenceState.Master)
				{
					// find more 
					ItemCollection list = item.Recurrence.GenerateItems(
						start - (item.EndTime - item.StartTime), 
						end + Reminder.MaxInterval);

					foreach (Item occurrence in list)
					{
						Reminder reminder = occurrence.Reminder;
						if (reminder != null)
						{
							if (reminder.Type == ReminderType.Leading)
							{
								// A leading reminder fires TimeInterval before the start. The
								// window is half-open, so a time equal to end is left for the next
								// window.
								DateTime t = occurrence.StartTime - reminder.TimeInterval;
								if (t >= start && t < end)
									result.Add(occurrence);
							}
						}
					}
				}
				else
				{
					Reminder reminder = item.Reminder;
					if (reminder != null)
					{
						if (reminder.Type == ReminderType.Leading)
						{
							DateTime t = item.StartTime - reminder.TimeInterval;
							if (t >= start && t < end)
								result.Add(item);
						}
						else
						{
							// Reminders that are not leading fire at a fixed absolute Time,
							// whatever the item's start.
							DateTime r = reminder.Time;
							if (r >= start && r < end)
								result.Add(item);
						}
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Retrieves a collection of all items whose end times need reminding of.
		/// </summary>
		/// <returns>A collection of items.</returns>
		private ItemCollection GetItemsToRemindOfEnd()
		{
			return GetItemsToRemindOfEnd(DateTime.Now);
		}

		/// <summary>
		/// Returns a collection of all items whose end times need reminding of.
		/// In recurrence items this method will only return occurrence items
		/// not the recurrence masters.
		/// </summary>
		/// <param name="time">Current time.</param>
		/// <returns>A collection of items.</returns>
		private ItemCollection GetItemsToRemindOfEnd(DateTime time)
		{
			DateTime start = time - TimeSpans.Minute;
			DateTime end = time + TimeSpans.Minute;

			return GetItemsToRemindOfEnd(start, end);
		}

		/// <summary>
		/// Returns a collection of all items whose end times need reminding of.
		/// In recurrence items this method will only return occurrence items
		/// not the recurrence masters.
		/// </summary>
		/// <param name="start">Start of reminder interval.</param>
		/// <param name="end">End of reminder interval.</param>
		/// <returns>A collection of items.</returns>
		private ItemCollection GetItemsToRemindOfEnd(DateTime start, DateTime end)
		{
			ItemCollection result = new ItemCollection(true);

			foreach (Item item in _items)
			{
				if (item.RecurrenceState == RecurrenceState.Master)
				{
					// find more 
					ItemCollection list = item.Recurrence.GenerateItems(
						start - (item.EndTime - item.StartTime), 
						end + Reminder.MaxInterval);

					foreach (Item occurrence in list)
					{
						Reminder reminder = occurrence.Reminder;
						if (reminder != null)
						{
							if (reminder.Type == ReminderType.Leading)
							{
								// End-time reminders use the same lead interval, but measured back
								// from EndTime rather than StartTime.
								DateTime t = occurrence.EndTime - reminder.TimeInterval;
								if (t >= start && t < end)
									result.Add(occurrence);
							}
						}
					}
				}
				else
				{
					Reminder reminder = item.Reminder;
					if (reminder != null)
					{
						if (reminder.Type == ReminderType.Leading)
						{
							DateTime t = item.EndTime - reminder.TimeInterval;
							if (t >= start && t < end)
								result.Add(item);
						}
						else
						{
							// Non-leading reminders here compare the same fixed Time that the
							// start-reminder check uses.
							DateTime r = reminder.Time;
							if (r >= start && r < end)
								result.Add(item);
						}
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Retrieves a collection of all tasks that need reminding of.
		/// </summary>
		/// <returns>A collection of tasks.</returns>
		public TaskCollection GetTasksToRemindOf()
		{
			return GetTasksToRemindOf(DateTime.Now);
		}

		/// <summary>
		/// Returns a collection of all tasks that need reminding of.
		/// </summary>
		/// <param name="time">Current time.</param>
		/// <returns>A collection of tasks.</returns>
		public TaskCollection GetTasksToRemindOf(DateTime time)
		{
			DateTime start = time - TimeSpans.Minute;
			DateTime end = time + TimeSpans.Minute;

			return GetTasksToRemindOf(start, end);
		}

		/// <summary>
		/// Returns a collection of all tasks that need reminding of.
		/// </summary>
		/// <param name="start">Start of reminder interval.</param>
		/// <param name="end">End of reminder interval.</param>
		/// <returns>A collection of tasks.</returns>
		public TaskCollection GetTasksToRemindOf(DateTime start, DateTime end)
		{
			TaskCollection result = new TaskCollection();

			foreach (Task task in _tasks)
			{
				Reminder reminder = task.Reminder;
				if (reminder != null && reminder.Type == ReminderType.Leading)
				{
					DateTime t = task.StartDate - reminder.TimeInterval;
					// Task windows include end, unlike the item checks, which exclude it. Only
					// leading reminders measured from StartDate are considered.
					if (t >= start && t <= end)
						result.Add(task);
				}
			}

			return result;
		}

		/// <summary>
		/// Invokes the reminders collection methods and fires reminder events.
		/// </summary>
		/// <param name="sender">Ignored.</param>
		/// <param name="e">Ignored.</param>
		private void OnCheckTimer(Object sender, EventArgs e)
		{
			if (!_disableReminders)
				CheckReminders();
		}

		/// <summary>
		/// Checks for triggered reminders and fires a ReminderTriggered event if any.
		/// </summary>
		private void CheckReminders()
		{
			// The window picks up where the previous check ended, so no moment is skipped between
			// ticks, even when a tick arrives late. The item checks use half-open [start, end)
			// windows, so a reminder time that equals the boundary is counted once, in the later
			// window.
			DateTime time = DateTime.Now;

			DateTime start = DateTime.MinValue;
			DateTime end = DateTime.MinValue;

			// _lastCheckStart stays DateTime.MinValue only until the first check runs. The first
			// window then looks back one full interval. With the default of 30 seconds and a tick
			// at 10:00:30, the window is 10:00:00 to 10:00:30.
			if (_lastCheckStart == DateTime.MinValue)
			{
				start = time - TimeSpans.FromSeconds(_remindersCheckInterval);
				end = time;
			}
			else
			{
				// On later ticks the window is from the last end to now. With a 30-second interval
				// and ticks at 10:00:30 and 10:01:00, the second window is 10:00:30 to 10:01:00.
				start = _lastCheckEnd;
				end = time;
			}

			// Start reminders, end-time reminders and task reminders are all tested against the
			// same window. This keeps the three event kinds in step for one tick.
			ItemCollection reminded = GetItemsToRemindOf(start, end);
			foreach (Item item in reminded)
			{
				OnItemReminderTriggered( new ItemEventArgs( item ) );
			}

			reminded = GetItemsToRemindOfEnd(start, end);
			foreach (Item item in reminded)
			{
				OnItemEndTimeTriggered( new ItemEventArgs( item ) );
			}

			TaskCollection taskReminded = GetTasksToRemindOf(start, end);
			foreach (Task task in taskReminded)
			{
				OnTaskReminderTriggered( new TaskEventArgs( task ) );
			}

			// These fields must be stored after the events fire. The next call relies on
			// _lastCheckEnd to continue the window without a gap.
			_lastCheckStart = start;
			_lastCheckEnd = end;
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="items">Collection of appointments and events to search.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		private DateTime GetFreePeriod(DateTime from, DateTime to,
			ItemCollection items, TimeSpan duration)
		{
			// Every item counts as busy from its start to its end time. Overlapping items are all
			// added to the same TimeRanges.
			TimeRanges busy = new TimeRanges();

			foreach (Item item in items)
				busy.Add(item.StartTime, item.EndTime);

			// Not returns the gaps between busy ranges, limited to [from, to]. Ranges holds a flat
			// list of start/end pairs, so the loop steps by 2, and index i+1 is always the end of
			// pair i.
			TimeRanges free = busy.Not(from, to);
			for (int i=0; i<free.Ranges.Count; i+=2)
			{
				DateTime start = (DateTime)free.Ranges[i];
				DateTime end = (DateTime)free.Ranges[i + 1];
				
				// The first gap that is long enough wins, so the result is the earliest start in
				// Ranges order rather than the longest gap. DateTime.MinValue means no gap was
				// long enough. When items is empty, the whole interval is one gap.
				if (end - start >= duration)
					return start;
			}
			return DateTime.MinValue;
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		public DateTime GetFreePeriod(DateTime from, DateTime to, TimeSpan duration)
		{
			ItemCollection items = GetAllItems(from, to);
			return GetFreePeriod(from, to, items, duration);
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <param name="resources">Collection of resources that cannot be considered as free.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		public DateTime GetFreePeriod(DateTime from, DateTime to, TimeSpan duration, 
			ResourceCollection resources)
		{
			ItemCollection item = GetAllItems(from, to);

			ItemCollection items = new ItemCollection( true );
			foreach (Item i in item)
			{
				// An item counts as busy only when it references at least one of the given
				// resources. An empty resources collection therefore leaves nothing busy, and the
				// whole interval is searched as free.
				bool busy = false;
				foreach (Resource r in resources)
				{
					if (i.Resources.Contains(r))
					{
						busy = true;
						break;
					}
				}
				if (busy)
					items.Add(i);
			}

			return GetFreePeriod(from, to, items, duration);
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <param name="contacts">Collection of contacts that cannot be considered as free.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		public DateTime GetFreePeriod(DateTime from, DateTime to, TimeSpan duration, 
			ContactCollection contacts)
		{
			ItemCollection item = GetAllItems(from, to);

			ItemCollection items = new ItemCollection( true );
			foreach (Item i in item)
			{
				// An item blocks time only when it lists one of the given contacts. Items with
				// none of them are ignored.
				bool busy = false;
				foreach (Contact c in contacts)
				{
					if (i.Contacts.Contains(c))
					{
						busy = true;
						break;
					}
				}
				if (busy)
					items.Add(i);
			}

			return GetFreePeriod(from, to, items, duration);
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <param name="locations">Collection of locations that cannot be considered as free.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		public DateTime GetFreePeriod(DateTime from, DateTime to, TimeSpan duration, 
			LocationCollection locations)
		{
			ItemCollection item = GetAllItems(from, to);

			ItemCollection items = new ItemCollection( true );
			foreach (Item i in item)
			{
				bool busy = false;
				foreach (Location l in locations)
				{
					// Locations are compared by reference. Only items whose single Location is one
					// of the given objects block time.
					if (i.Location == l)
					{
						busy = true;
						break;
					}
				}
				if (busy)
					items.Add(i);
			}

			return GetFreePeriod(from, to, items, duration);
		}

		/// <summary>
		/// Returns a free time period within the specified interval.
		/// </summary>
		/// <param name="from">Beginning of searched interval.</param>
		/// <param name="to">End of searched interval.</param>
		/// <param name="duration">Minimal desired duration of the free interval.</param>
		/// <param name="tasks">Collection of tasks that cannot be considered as free.</param>
		/// <returns>Start time of free interval if any or DateTime.MinValue if there isn't.</returns>
		public DateTime GetFreePeriod(DateTime from, DateTime to, TimeSpan duration, 
			TaskCollection tasks)
		{
			ItemCollection item = GetAllItems(from, to);

			ItemCollection items = new ItemCollection( true );
			foreach (Item i in item)
			{
				bool busy = false;
				foreach (Task t in tasks)
				{
					// Tasks are compared by reference against the item's single Task.
					if (i.Task == t)
					{
						busy = true;
						break;
					}
				}
				if (busy)
					items.Add(i);
			}

			return GetFreePeriod(from, to, items, duration);
		}

		/// <summary>
		/// Gets a collection of all items in the schedule.
		/// </summary>
		public ItemCollection Items
		{
			get { return _items; }
		}

		internal ItemCollection HiddenItems
		{
			get { return _hiddenItems; }
		}

		internal ItemCollection AllItems
		{
			get
			{
				// This is a new combined collection on each call. Adding to it does not change
				// _items or _hiddenItems.
				ItemCollection result = new ItemCollection( true );
				result.AddRange( _items );
				result.AddRange( _hiddenItems );

				return result;
			}
		}

		/// <summary>
		/// Gets a collection of all tasks in the schedule.
		/// </summary>
		public TaskCollection Tasks
		{
			get { return _tasks; }
		}

		/// <summary>
		/// Gets a collection of all contacts in the schedule.
		/// </summary>
		public ContactCollection Contacts
		{
			get { return _contacts; }
		}

		/// <summary>
		/// Gets a collection of all resources in the schedule.
		/// </summary>
		public ResourceCollection Resources
		{
			get { return _resources; }
		}

		/// <summary>
		/// Gets a collection of all locations in the schedule.
		/// </summary>
		public LocationCollection Locations
		{
			get { return _locations; }
		}

		/// <summary>
		/// Disables or enables the Reminder Triggered mechanism.
		/// </summary>
		public bool DisableReminders
		{
			get { return _disableReminders; }
			set { _disableReminders = value; }
		}

		/// <summary>
		/// Gets or sets the intefval between consecutive checks for triggered reminders in seconds.
		/// </summary>
		public int RemindersCheckInterval
		{
			get { return _remindersCheckInterval; }
			set 
			{
				// Zero or negative values are ignored silently, and the previous interval stays in
				// force.
				if (value <= 0)
					return;

				if (_remindersCheckInterval == value)
					return;

				_remindersCheckInterval = value;
				// The new interval only affects when the next tick comes. The window start still
				// comes from _lastCheckEnd.
				_checkTimer.Interval = (_remindersCheckInterval * 1000);
			}
		}

		private ItemCollection _items; 
		private ItemCollection _hiddenItems; 
		private TaskCollection _tasks; 
		private ContactCollection _contacts; 
		private ResourceCollection _resources; 
		private LocationCollection _locations; 
		private bool _isLoading;

		DateTime _lastCheckStart;
		DateTime _lastCheckEnd;

		private System.Windows.Forms.Timer _checkTimer; 
		private bool _disableReminders; 
		private int _remindersCheckInterval; 
	}
}
