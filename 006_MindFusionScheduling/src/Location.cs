using System;
using System.Xml;

namespace MindFusion.Scheduling
{
    /// <summary>
    /// Represents a location, that is a resource with additional information
    /// about its physical address.
    /// </summary>
    public class Location : Resource
    {
        /// <summary>
        /// Defines a location as a resource with address fields. Every address field starts empty
        /// rather than null.
        /// </summary>
        private string _address;
        private string _country;
        private string _city;
        private string _state;
        private string _zipCode;

        /// <summary>
        /// Initializes a new instance of the <see cref="Location"/> class.
        /// </summary>
        public Location()
        {
            // Replaces the RSC id created by the base constructor with one using the LOC prefix.
            Id = IdGenerator.Generate("LOC" /* [NOLOC]*/);
            _address = "" /* string.Empty */;
            _country = "" /* string.Empty */;
            _city = "" /* string.Empty */;
            _state = "" /* string.Empty */;
            _zipCode = "" /* string.Empty */;
        }

        /// <summary>
        /// Writes the data that represents this location during a serialization operation.
        /// </summary>
        /// <param name="element">The XML element to which to write the data.</param>
        /// <param name="context">The serialization context.</param>
        public override void SaveTo(System.Xml.XmlElement element,
            XmlSerializationContext context)
        {
            // Base fields are written first, so the location's data includes the id, name, brushes
            // and tag elements.
            base.SaveTo(element, context);

            context.WriteString(_address, "address" /* [NOLOC]*/, element);
            context.WriteString(_country, "country" /* [NOLOC]*/, element);
            context.WriteString(_city, "city" /* [NOLOC]*/, element);
            context.WriteString(_state, "state" /* [NOLOC]*/, element);
            context.WriteString(_zipCode, "zipcode" /* [NOLOC]*/, element);
        }

        /// <summary>
        /// Saves the settings of the <see cref="Location"/> object to an XML output stream.
        /// </summary>
        /// <param name="writer">The XmlWriter to save the <see cref="Location"/> to.</param>
        /// <param name="context">Contains information about the calendar to which this location belongs.</param>
        [Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
        public override void SaveTo(System.Xml.XmlWriter writer, SerializationContext context)
        {
            // Base elements are written before the address elements, matching the order the
            // version 3 reader expects.
            base.SaveTo(writer, context);

            writer.WriteElementString("address" /* [NOLOC]*/, _address);
            writer.WriteElementString("country" /* [NOLOC]*/, _country);
            writer.WriteElementString("city" /* [NOLOC]*/, _city);
            writer.WriteElementString("state" /* [NOLOC]*/, _state);
            writer.WriteElementString("zipcode" /* [NOLOC]*/, _zipCode);
        }

        /// <summary>
        /// Reads the Location's settings from an XML stream.
        /// </summary>
        /// <param name="element">The XML element from which to read the data.</param>
        /// <param name="context">The serialization context.</param>
        public override void LoadFrom(System.Xml.XmlElement element,
            XmlSerializationContext context)
        {
            // Values are looked up by element name, so reading the base fields first is not
            // required for correct lookup.
            base.LoadFrom(element, context);

            _address = context.ReadString("address" /* [NOLOC]*/, element);
            _country = context.ReadString("country" /* [NOLOC]*/, element);
            _city = context.ReadString("city" /* [NOLOC]*/, element);
            _state = context.ReadString("state" /* [NOLOC]*/, element);
            _zipCode = context.ReadString("zipcode" /* [NOLOC]*/, element);
        }

        /// <summary>
        /// Loads settings of a <see cref="Location"/> object from an XML data stream.
        /// </summary>
        /// <param name="reader">The XmlReader to load this <see cref="Location"/> from.</param>
        /// <param name="context">Contains information about the calendar to which this location belongs.</param>
        [Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
        public override void LoadFrom(System.Xml.XmlReader reader, SerializationContext context)
        {
            // In version 3 and later files, the base data (id, name, brushes, tag) comes first.
            if (context.FileVersion >= 3)
                base.LoadFrom(reader, context);

            // Older files hold only id and name before the address elements, so the base reader
            // cannot be used for them.
            if (context.FileVersion < 3)
            {
                Id = reader.ReadElementString("id" /* [NOLOC]*/);
                Name = reader.ReadElementString("name" /* [NOLOC]*/);
            }

            _address = reader.ReadElementString("address" /* [NOLOC]*/);
            _country = reader.ReadElementString("country" /* [NOLOC]*/);
            _city = reader.ReadElementString("city" /* [NOLOC]*/);
            _state = reader.ReadElementString("state" /* [NOLOC]*/);
            _zipCode = reader.ReadElementString("zipcode" /* [NOLOC]*/);

            // Older location data stores its brushes after the address fields and has no tag
            // element, so the tag stays as it was.
            if (context.FileVersion < 3)
                SetCustomBrushes(Utilities.LoadCustomBrushesFrom(
                    "brushes" /* [NOLOC]*/, reader, context));
        }

        /// <summary>
        /// Gets or sets the address of this location.
        /// </summary>
        public string Address
        {
            get { return _address; }
            set { _address = value; }
        }

        /// <summary>
        /// Gets or sets the country of this location.
        /// </summary>
        public string Country
        {
            get { return _country; }
            set { _country = value; }
        }

        /// <summary>
        /// Gets or sets the city of this location.
        /// </summary>
        public string City
        {
            get { return _city; }
            set { _city = value; }
        }

        /// <summary>
        /// Gets or sets the state of this location.
        /// </summary>
        public string State
        {
            get { return _state; }
            set { _state = value; }
        }

        /// <summary>
        /// Gets or sets the zip code of this location.
        /// </summary>
        public string ZipCode
        {
            get { return _zipCode; }
            set { _zipCode = value; }
        }
    }
}
