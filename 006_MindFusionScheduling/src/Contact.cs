namespace MindFusion.Scheduling
{
	using System;
	using System.Xml;

	/// <summary>
	/// Stores information for Contact resources.
	/// </summary>
	public class Contact : Resource
	{

		/// <summary>
		/// Creates a new Contact resource.
		/// </summary>
		public Contact() : base()
		{
			// Every new contact gets its own generated id; the string fields start out empty
			// rather than null.
			this.Id = IdGenerator.Generate("CNT");
			_firstName = "";
			_middleName = "";
			_lastName = "";
			_address = "";
			_email = "";
			_phone = "";
		}

		/// <summary>
		/// Saves the persistent state of the contact to an XML element.
		/// </summary>
		public override void SaveTo(System.Xml.XmlElement element, XmlSerializationContext context)
		{
			base.SaveTo (element, context);

			// The element order here must match the order read back in LoadFrom.
			context.WriteString(_firstName, "firstname", element);
			context.WriteString(_middleName, "middlename", element);
			context.WriteString(_lastName, "lastname", element);
			context.WriteString(_address, "address", element);
			context.WriteString(_phone, "phone", element);
			context.WriteString(_email, "email", element);
		}

		[Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
		public override void SaveTo(XmlWriter writer, SerializationContext context)
		{
			base.SaveTo (writer, context);

			writer.WriteElementString("firstname", _firstName);
			writer.WriteElementString("middlename", _middleName);
			writer.WriteElementString("lastname", _lastName);
			writer.WriteElementString("address", _address);
			writer.WriteElementString("phone", _phone);
			writer.WriteElementString("email", _email);
		}

		/// <summary>
		/// Restores the state of the contact from an XML element.
		/// </summary>
		public override void LoadFrom (XmlElement element, XmlSerializationContext context)
		{
			base.LoadFrom (element, context);

			_firstName = context.ReadString("firstname", element);
			_middleName = context.ReadString("middlename", element);
			_lastName = context.ReadString("lastname", element);
			_address = context.ReadString("address", element);
			_phone = context.ReadString("phone", element);
			_email = context.ReadString("email", element);
		}

		[Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
		public override void LoadFrom (XmlReader reader, SerializationContext context)
		{
			// Files older than version 3 carry no base resource block; only the id is stored
			// before the names.
			if (context.FileVersion >= 3)
			{
				base.LoadFrom (reader, context);
			}
			if (context.FileVersion < 3)
			{
				this.Id = reader.ReadElementString("id");
			}
			// The XmlReader overload reads elements strictly in sequence, so this order must match
			// the obsolete SaveTo exactly.
			_firstName = reader.ReadElementString("firstname");
			_middleName = reader.ReadElementString("middlename");
			_lastName = reader.ReadElementString("lastname");
			_address = reader.ReadElementString("address");
			_phone = reader.ReadElementString("phone");
			_email = reader.ReadElementString("email");
			// Files older than version 3 keep the colors after the contact fields, so they are
			// read last and turned into custom brushes.
			if (context.FileVersion < 3)
			{
				this.SetCustomBrushes(Utilities.LoadCustomColorsFrom("colors", reader, context));
			}
		}

		/// <summary>
		/// Gets or sets the first name of the contact.
		/// </summary>
		public string FirstName
		{
			get
			{ 
				return _firstName; 
			}
			set
			{
				_firstName = value;
			}
		}

		/// <summary>
		/// Gets or sets the middle name of the contact.
		/// </summary>
		public string MiddleName
		{
			get
			{ 
				return _middleName; 
			}
			set
			{
				_middleName = value;
			}
		}

		/// <summary>
		/// Gets or sets the last name of the contact.
		/// </summary>
		public string LastName
		{
			get
			{ 
				return _lastName; 
			}
			set
			{
				_lastName = value;
			}
		}

		/// <summary>
		/// Gets or sets the full address of the contact.
		/// </summary>
		public string Address
		{
			get
			{ 
				return _address; 
			}
			set
			{
				_address = value;
			}
		}

		/// <summary>
		/// Gets or sets the phone number of the contact.
		/// </summary>
		public string Phone
		{
			get
			{ 
				return _phone; 
			}
			set
			{
				_phone = value;
			}
		}

		/// <summary>
		/// Gets or sets the email address of the contact.
		/// </summary>
		public string Email
		{
			get
			{ 
				return _email; 
			}
			set
			{
				_email = value;
			}
		}


		private string _firstName;
		private string _middleName;
		private string _lastName;
		private string _address;
		private string _phone;
		private string _email;
	}
}
