// Stands in for the scheduling library's XML serialization context: writes and reads named
// values as child elements, saves items and resources with their registered class ids, and
// keeps the brushes that resources refer to in one references table.
using System;
using System.Collections;
using System.Globalization;
using System.Xml;

namespace MindFusion.Scheduling
{
	public class XmlSerializationContext : SerializationContext
	{
		private XmlDocument _document;
		private ArrayList _brushes = new ArrayList();
		private Hashtable _loadedBrushes = new Hashtable();

		internal XmlSerializationContext(Schedule schedule, XmlDocument document)
			: this(schedule, Schedule.CurrentVersion, document)
		{
		}

		internal XmlSerializationContext(Schedule schedule, int fileVersion, XmlDocument document)
			: base(schedule, fileVersion)
		{
			_document = document;
		}

		public XmlDocument Document
		{
			get { return _document; }
		}

		public XmlElement AddChildElement(string name, XmlElement parent)
		{
			XmlElement element = _document.CreateElement(name);
			parent.AppendChild(element);
			return element;
		}

		public void WriteString(string value, string name, XmlElement parent)
		{
			AddChildElement(name, parent).InnerText = value == null ? "" : value;
		}

		// A value that is missing reads as the type's default.
		public string ReadString(string name, XmlElement parent)
		{
			XmlElement element = Utilities.SelectSingleNode(parent, name);
			return element == null ? "" : element.InnerText;
		}

		public void WriteInt(int value, string name, XmlElement parent)
		{
			WriteString(XmlConvert.ToString(value), name, parent);
		}

		public int ReadInt(string name, XmlElement parent)
		{
			string text = ReadString(name, parent);
			return text == "" ? 0 : XmlConvert.ToInt32(text);
		}

		public void WriteLong(long value, string name, XmlElement parent)
		{
			WriteString(XmlConvert.ToString(value), name, parent);
		}

		public long ReadLong(string name, XmlElement parent)
		{
			string text = ReadString(name, parent);
			return text == "" ? 0 : XmlConvert.ToInt64(text);
		}

		public void WriteBool(bool value, string name, XmlElement parent)
		{
			WriteString(XmlConvert.ToString(value), name, parent);
		}

		public bool ReadBool(string name, XmlElement parent)
		{
			string text = ReadString(name, parent);
			return text != "" && XmlConvert.ToBoolean(text);
		}

		public void WriteDateTime(DateTime value, string name, XmlElement parent)
		{
			WriteString(XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind), name, parent);
		}

		public DateTime ReadDateTime(string name, XmlElement parent)
		{
			string text = ReadString(name, parent);
			return text == "" ? DateTime.MinValue : XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind);
		}

		// An item goes into a new child element, or into parent itself when name is empty.
		public void SaveItem(Item item, XmlElement parent, string name)
		{
			XmlElement element = name == "" ? parent : AddChildElement(name, parent);
			element.SetAttribute("class", ClassIdOf(item.GetType()));
			item.SaveTo(element, this);
		}

		public Item LoadItem(XmlElement element)
		{
			Item item = InstantiateItem(element.GetAttribute("class"));
			item.LoadFrom(element, this);
			return item;
		}

		public void SaveResource(Resource resource, XmlElement parent, string name)
		{
			XmlElement element = AddChildElement(name, parent);
			element.SetAttribute("class", ClassIdOf(resource.GetType()));
			resource.SaveTo(element, this);
		}

		public Resource LoadResource(XmlElement element)
		{
			Resource resource = InstantiateResource(element.GetAttribute("class"));
			resource.LoadFrom(element, this);
			return resource;
		}

		private static string ClassIdOf(Type type)
		{
			ClassDescriptor desc = Schedule.TypeTable[type] as ClassDescriptor;
			if (desc == null)
				throw new InvalidOperationException("The class " + type.FullName + " is not registered for serialization.");
			return desc.ClassId;
		}

		// A tag is written by the schedule's SerializeTag handlers; unhandled tags are kept as text.
		public void WriteTag(object owner, object tag, string name, XmlElement parent)
		{
			if (tag == null)
				return;
			XmlElement element = AddChildElement(name, parent);
			if (!Schedule.RaiseSerializeTag(owner, tag, element, this))
				element.InnerText = tag.ToString();
		}

		public object ReadTag(object owner, string name, XmlElement parent)
		{
			XmlElement element = Utilities.SelectSingleNode(parent, name);
			if (element == null)
				return null;
			object tag = element.InnerText;
			Schedule.RaiseDeserializeTag(owner, ref tag, element, this);
			return tag;
		}

		public void WriteCustomBrushes(CustomBrushes brushes, string name, XmlElement parent)
		{
			XmlElement element = AddChildElement(name, parent);
			element.SetAttribute("primary", BrushRef(brushes.PrimaryBrush));
			element.SetAttribute("secondary", BrushRef(brushes.SecondaryBrush));
		}

		public CustomBrushes ReadCustomBrushes(string name, XmlElement parent)
		{
			CustomBrushes brushes = new CustomBrushes();
			XmlElement element = Utilities.SelectSingleNode(parent, name);
			if (element != null)
			{
				brushes.PrimaryBrush = _loadedBrushes[element.GetAttribute("primary")] as MindFusion.Drawing.Brush;
				brushes.SecondaryBrush = _loadedBrushes[element.GetAttribute("secondary")] as MindFusion.Drawing.Brush;
			}
			return brushes;
		}

		private string BrushRef(MindFusion.Drawing.Brush brush)
		{
			if (brush == null)
				return "";
			int index = _brushes.IndexOf(brush);
			if (index < 0)
				index = _brushes.Add(brush);
			return index.ToString(CultureInfo.InvariantCulture);
		}

		// Writes the brushes that WriteCustomBrushes collected.
		public void WriteBrushes(XmlElement parent)
		{
			for (int i = 0; i < _brushes.Count; i++)
			{
				XmlElement element = AddChildElement("brush", parent);
				element.SetAttribute("id", i.ToString(CultureInfo.InvariantCulture));
				element.InnerText = MindFusion.Drawing.Brush.Serialize((MindFusion.Drawing.Brush)_brushes[i]);
			}
		}

		public void ReadBrushes(XmlElement parent)
		{
			foreach (XmlElement element in Utilities.SelectNodes(parent, "brush"))
				_loadedBrushes[element.GetAttribute("id")] = MindFusion.Drawing.Brush.Deserialize(element.InnerText);
		}
	}
}
