using System;
using System.Xml;

namespace MindFusion.Scheduling
{
    /// <summary>
    /// Defines a resource with an ID, name and custom colors.
    /// </summary>
    public class Resource
    {
        /// <summary>
        /// Defines a resource with an ID, a name, custom brushes and a tag. The ID is generated
        /// with the RSC prefix, and the name starts out empty rather than null.
        /// </summary>
        private string _id;
        private string _name;

        private CustomBrushes _customBrushes;

        private object _tag;

        /// <summary>
        /// Initializes a new instance of the <see cref="Resource"/> class.
        /// </summary>
        public Resource()
        {
            _id = IdGenerator.Generate("RSC" /* [NOLOC]*/);
            _name = "" /* string.Empty */;
            _tag = null;
            _customBrushes = new CustomBrushes();
        }

        /// <summary>
        /// Writes the data that represents this resource during a serialization operation.
        /// </summary>
        /// <param name="element">The XML element to which to write the data.</param>
        /// <param name="context">The serialization context.</param>
        public virtual void SaveTo(System.Xml.XmlElement element,
            XmlSerializationContext context)
        {
            // The element names written here must match the names read in LoadFrom, because
            // loading looks each value up by name.
            context.WriteString(_id, "id" /* [NOLOC]*/, element);
            context.WriteString(_name, "name" /* [NOLOC]*/, element);
            context.WriteCustomBrushes(_customBrushes, "brushes" /* [NOLOC]*/, element);
            context.WriteTag(this, _tag, "tag" /* [NOLOC]*/, element);
        }

        /// <summary>
        /// Saves the settings of the <see cref="Resource"/> object to an XML output stream.
        /// </summary>
        /// <param name="writer">The XmlWriter to save the <see cref="Resource"/> to.</param>
        /// <param name="context">Contains information about the calendar to which this resource belongs.</param>
        [Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
        public virtual void SaveTo(System.Xml.XmlWriter writer, SerializationContext context)
        {
            // The reader overload reads these elements in this same order, so they must be written
            // in this sequence.
            writer.WriteElementString("id" /* [NOLOC]*/, _id);
            writer.WriteElementString("name" /* [NOLOC]*/, _name);
            Utilities.SaveCustomBrushesTo("brushes" /* [NOLOC]*/, _customBrushes, writer, context);
            Utilities.SaveTagTo("tag" /* [NOLOC]*/, _tag, writer, context);
        }

        /// <summary>
        /// Reads the Resource's settings from an XML stream.
        /// </summary>
        /// <param name="element">The XML element from which to read the data.</param>
        /// <param name="context">The serialization context.</param>
        public virtual void LoadFrom(System.Xml.XmlElement element,
            XmlSerializationContext context)
        {
            // Each field is replaced by what is read. The brushes object is replaced too, so
            // references to the old one no longer reflect this resource.
            _id = context.ReadString("id" /* [NOLOC]*/, element);
            _name = context.ReadString("name" /* [NOLOC]*/, element);
            _customBrushes = context.ReadCustomBrushes("brushes" /* [NOLOC]*/, element);
            _tag = context.ReadTag(this, "tag" /* [NOLOC]*/, element);
        }

        /// <summary>
        /// Loads settings of a <see cref="Resource"/> object from an XML data stream.
        /// </summary>
        /// <param name="reader">The XmlReader to load this <see cref="Resource"/> from.</param>
        /// <param name="context">Contains information about the calendar to which this resource belongs.</param>
        [Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
        public virtual void LoadFrom(System.Xml.XmlReader reader, SerializationContext context)
        {
            // The reader overload is order dependent: id and name must come first, then the
            // brushes, then the tag.
            _id = reader.ReadElementString("id" /* [NOLOC]*/);
            _name = reader.ReadElementString("name" /* [NOLOC]*/);

            // Files before version 3 store two colors under a colors element instead of brushes;
            // each color becomes a solid brush on the existing brushes object.
            if (context.FileVersion >= 3)
                _customBrushes = Utilities.LoadCustomBrushesFrom(
                    "brushes" /* [NOLOC]*/, reader, context);
            else
            {
                reader.ReadStartElement("colors");
                _customBrushes.PrimaryBrush = new MindFusion.Drawing.SolidBrush(
                    Utilities.LoadColorFrom("primary" /* [NOLOC]*/, reader, context));
                _customBrushes.SecondaryBrush = new MindFusion.Drawing.SolidBrush(
                    Utilities.LoadColorFrom("secondary" /* [NOLOC]*/, reader, context));
                reader.ReadEndElement();
            }
            _tag = Utilities.LoadTagFrom("tag" /* [NOLOC]*/, reader, context);
        }

        /// <summary>
        /// Gets or sets a string that uniquely identifies this resource.
        /// </summary>
        public string Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Gets or sets the name of this resource.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Gets an object that contains the brushes used to color this resource.
        /// </summary>
        public CustomBrushes CustomBrushes
        {
            get { return _customBrushes; }
        }

        /// <summary>
        /// Internal so derived loaders can replace the brushes while the public property stays
        /// read-only.
        /// </summary>
        internal void SetCustomBrushes(CustomBrushes value)
        {
            _customBrushes = value;
        }

        private bool ShouldSerializeCustomBrushes()
        {
            return _customBrushes.ShouldSerialize();
        }

        private void ResetCustomBrushes()
        {
            _customBrushes.Reset();
        }


        /// <summary>
        /// Gets or sets an object storing additional information related to the resource.
        /// </summary>
        public object Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        private bool ShouldSerializeTag()
        {
            return _tag != null;
        }

        private void ResetTag()
        {
            Tag = null;
        }
    }
}
