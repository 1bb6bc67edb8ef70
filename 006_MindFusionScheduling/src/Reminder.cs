namespace MindFusion.Scheduling
{
	using System;
	using System.Xml;

	/// <summary>
	/// Represents a reminder. 
	/// </summary>
	public sealed class Reminder : ICloneable
	{
		/// <summary>
		/// The maximal reaction time; 48 hours.
		/// </summary>
		public static readonly TimeSpan MaxInterval = TimeSpans.FromDays(2);

		/// <summary>
		/// Creates a new reminder.
		/// </summary>
		public Reminder()
		{
			// The defaults must match the ShouldSerialize and Reset methods below: Leading, zero
			// interval, MinValue time.
			_type = ReminderType.Leading;
			_timeInterval = TimeSpan.Zero;
			_time = DateTime.MinValue;
			_message = "";
			_playSound = false;
			_soundFileName = "";
		}

		/// <summary>
		/// Creates a deep copy of a reminder.
		/// </summary>
		/// <returns>Deep copy of the reminder.</returns>
		public Object Clone()
		{
			Reminder clone = new Reminder();
			clone._type = this._type;
			clone._timeInterval = _timeInterval;
			clone._time = _time;
			clone._message = _message;
			clone._playSound = _playSound;
			clone._soundFileName = _soundFileName;

			return clone;
		}

		/// <summary>
		/// Saves the persistent state of the reminder to an XML element.
		/// </summary>
		public void SaveTo(XmlElement element, XmlSerializationContext context)
		{
			context.WriteString(_type.ToString(), "type", element);
			// Both the interval and the date are stored as raw tick counts, so the round trip
			// loses no precision.
			context.WriteLong(_timeInterval.Ticks, "timeInterval", element);
			context.WriteLong(_time.Ticks, "date", element);
			context.WriteString(_message, "message", element);
			context.WriteBool(_playSound, "playSound", element);
			context.WriteString(_soundFileName, "soundFileName", element);
		}

		/// <summary>
		/// Saves the persistent state of the reminder to an XML element.
		/// </summary>
		[Obsolete("Use the SaveTo overload that accepts an XmlElement as an argument.")]
		public void SaveTo(XmlWriter writer, SerializationContext context)
		{
			writer.WriteElementString("type", _type.ToString());
			writer.WriteElementString("timeInterval", MindFusion.Convert.FromInt64(_timeInterval.Ticks));
			writer.WriteElementString("date", MindFusion.Convert.FromInt64(_time.Ticks));
			writer.WriteElementString("message", _message);
			writer.WriteElementString("playSound", MindFusion.Convert.FromBoolean(_playSound));
			writer.WriteElementString("soundFileName", _soundFileName);
		}

		/// <summary>
		/// Restores the state of the reminder.
		/// </summary>
		public void LoadFrom (XmlElement element, XmlSerializationContext context)
		{
			// The type is saved by enum name, so renaming a ReminderType member breaks files that
			// are already saved.
			_type = (ReminderType)Converter.ToEnum(typeof (ReminderType), context.ReadString("type", element));
			_timeInterval = new TimeSpan(context.ReadLong("timeInterval", element));
			_time = new DateTime(context.ReadLong("date", element));
			_message = context.ReadString("message", element);
			_playSound = context.ReadBool("playSound", element);
			_soundFileName = context.ReadString("soundFileName", element);
		}

		/// <summary>
		/// Restores the state of the reminder.
		/// </summary>
		[Obsolete("Use the LoadFrom overload that accepts an XmlElement as an argument.")]
		public void LoadFrom (XmlReader reader, SerializationContext context)
		{
			// The XmlReader overload reads elements in a fixed order, so it must match the
			// obsolete SaveTo exactly.
			_type = (ReminderType) MindFusion.Convert.ToEnum(typeof(ReminderType), reader.ReadElementString("type"), false);
			_timeInterval = new TimeSpan(Convert.ToInt64(reader.ReadElementString("timeInterval")));
			_time = new DateTime(Convert.ToInt64(reader.ReadElementString("date")));
			_message = reader.ReadElementString("message");
			_playSound = Convert.ToBoolean(reader.ReadElementString("playSound"));
			_soundFileName = reader.ReadElementString("soundFileName");
		}

		/// <summary>
		/// Occurs when a property of the reminder changes.
		/// </summary>
		internal event EventHandler Changed;

		private void OnChanged (EventArgs e)
		{
			if (Changed != null)
				Changed(this, e);
		}

		/// <summary>
		/// Indicates whether the reminder procedes or follows the item to which it belongs.
		/// </summary>
		public ReminderType Type
		{
			get {return _type;}
			set
			{
				if (_type == value)
					return;

				_type = value;
				OnChanged (EventArgs.Empty);
			}
		}

		/// <summary>
		/// ShouldSerialize and Reset methods, found by name through reflection, tell designers when
		/// a value differs from its default.
		/// </summary>
		private bool ShouldSerializeType()
		{
			return _type != ReminderType.Leading;
		}

		private void ResetReminderType()
		{
			Type = ReminderType.Leading;
		}

		/// <summary>
		/// Determines the position of the reminder relative to the reminder owner.
		/// </summary>
		public TimeSpan TimeInterval
		{
			get {return _timeInterval;}
			set
			{
				// Out-of-range values, below zero or above MaxInterval (two days), are ignored
				// without an error, and Changed is not raised.
				if (value < TimeSpan.Zero)
					return;
				
				if (value > MaxInterval)
					return;

				// Setting the same value raises no Changed; every setter here follows this rule.
				if (_timeInterval == value)
					return;

				_timeInterval = value;
				OnChanged (EventArgs.Empty);
			}
		}

		private bool ShouldSerializeTimeInterval()
		{
			return _timeInterval != TimeSpan.Zero;
		}

		private void ResetTimeInterval()
		{
			TimeInterval = TimeSpan.Zero;
		}

		/// <summary>
		/// Specifies the absolute date and time of the reminder.
		/// </summary>
		public DateTime Time
		{
			get {return _time;}
			set
			{
				if (_time == value)
					return;

				_time = value;
				OnChanged (EventArgs.Empty);
			}
		}

		private bool ShouldSerializeTime()
		{
			return _time != DateTime.MinValue;
		}

		private void ResetTime()
		{
			Time = DateTime.MinValue;
		}

		/// <summary>
		/// Gets or sets the message of the reminder.
		/// </summary>
		public string Message
		{
			get {return _message;}
			set
			{
				if (_message == value)
					return;

				_message = value;
				OnChanged (EventArgs.Empty);
			}
		}

		/// <summary>
		/// Determines whether the reminder should play a sound.
		/// </summary>
		public bool PlaySound
		{
			get {return _playSound;}
			set
			{
				if (_playSound == value)
					return;

				_playSound = value;
				OnChanged (EventArgs.Empty);
			}
		}

		/// <summary>
		/// Gets or sets the name of the sound file of the reminder.
		/// </summary>
		public string SoundFileName
		{
			get {return _soundFileName;}
			set
			{
				if (_soundFileName == value)
					return;

				_soundFileName = value;
				OnChanged (EventArgs.Empty);
			}
		}


		private System.TimeSpan _timeInterval;
		private System.DateTime _time;
		private string _message;
		private bool _playSound;
		private string _soundFileName;
		private ReminderType _type;
	}
}
