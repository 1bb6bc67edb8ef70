using System;
using System.Xml;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Provides data for the OnSerializeTag and OnDeserializeTag events.
	/// </summary>
	/// <remarks>If your custom code populates the Representation property
	/// on serialization, the data is written into a &lt;tag&gt;&lt;/tag&gt; xml tag
	/// instead of a character data element.
	/// </remarks>
	public class SerializeTagEventArgs : System.EventArgs
	{
		/// <summary>
		/// Intialize object with item, tag and respective xml element.
		/// </summary>
		internal SerializeTagEventArgs(object item, object tag, 
			XmlElement element, XmlSerializationContext context)
		{
			// Handled starts false, so the default serialization runs unless a handler sets it to
			// true.
			this.item = item;
			this.tag = tag;
			// When writing, the element starts as the one passed in, and a handler may replace or
			// fill it. When reading, its content is the source used to rebuild Tag.
			this.representation = element;
			this.context = context;
			handled = false;
		}

		/// <summary>
		/// Returns the item that is being serialized or deserialized.
		/// </summary>
		public object Object { get { return item; } }

		/// <summary>
		/// Gets or sets the current item tag.
		/// </summary>
		public object Tag { get { return tag; } set { tag = value; } }

		/// <summary>
		/// Gets or sets the xml element that represents the serialized object.
		/// The content of the element is used to populate the Tag property
		/// when the object is being deserialized.
		/// </summary>
		public System.Xml.XmlElement Representation
		{
			get { return representation; }
			set { representation = value; }
		}

		/// <summary>
		/// Gets or sets whether the event has been handled.
		/// If set to true then default operations are not executed.
		/// </summary>
		public bool Handled { get { return handled; } set { handled = value; } }

		/// <summary>
		/// Gets the containing xml document.
		/// </summary>
		public XmlSerializationContext Context { get { return context; } }

		object item;
		object tag;
		XmlElement representation;
		XmlSerializationContext context;
		bool handled;
	}
}
