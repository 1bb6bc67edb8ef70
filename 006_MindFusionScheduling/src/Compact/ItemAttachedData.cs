using System;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Attached data of calendar items.
	/// </summary>
	internal sealed class ItemAttachedData : ICloneable
	{
		private int listLane;

		private int forcePriority;

		private int actualListLane;

		/// <summary>
		/// Initializes a new instance of the ItemAttachedData class.
		/// </summary>
		public ItemAttachedData()
		{
			// ListLane starts at -1 while ForcePriority and ActualListLane start at 0. Any new
			// field must also be added to Clone, InitializeFrom, SaveTo and LoadFrom, or copies
			// and saved files will drop it.
			listLane = -1;
			forcePriority = 0;
			actualListLane = 0;
		}

		/// <summary>
		/// Clones this attached data instance.
		/// </summary>
		/// <returns>A clone of this instance.</returns>
		public object Clone()
		{
			// All fields are ints, so the clone shares no state with this instance.
			ItemAttachedData result = new ItemAttachedData();
			result.ListLane = ListLane;
			result.ForcePriority = ForcePriority;
			result.ActualListLane = ActualListLane;

			return result;
		}

		/// <summary>
		/// Copies the contents of another data instance into this one.
		/// </summary>
		/// <param name="data">The data instance to copy from.</param>
		public void InitializeFrom(ItemAttachedData data)
		{
			// The argument is read without a null check, so a null data throws here.
			ListLane = data.ListLane;
			ForcePriority = data.ForcePriority;
			ActualListLane = data.ActualListLane;
		}

		/// <summary>
		/// Writes contents of this data instance to an XmlElement.
		/// </summary>
		/// <param name="element">The XmlElement to write to.</param>
		/// <param name="context">The serialization context.</param>
		public void SaveTo(System.Xml.XmlElement element, XmlSerializationContext context)
		{
			// These element names must stay identical to the ones read in LoadFrom.
			context.WriteInt(listLane, "listLane", element);
			context.WriteInt(forcePriority, "forcePriority", element);
			context.WriteInt(actualListLane, "actualListLane", element);
		}

		/// <summary>
		/// Reads contents of this data instance from an XmlElement.
		/// </summary>
		/// <param name="element">The XmlElement to read from.</param>
		/// <param name="context">The serialization context.</param>
		public void LoadFrom(System.Xml.XmlElement element, XmlSerializationContext context)
		{
			// Values are read back in full with no defaults applied here; a missing element yields
			// whatever ReadInt returns.
			listLane = context.ReadInt("listLane", element);
			forcePriority = context.ReadInt("forcePriority", element);
			actualListLane = context.ReadInt("actualListLane", element);
		}

		/// <summary>
		/// Gets or sets the lane assigned to this item, when the ListCell is in multi-lane mode.
		/// </summary>
		public int ListLane
		{
			get { return listLane; }
			set { listLane = value; }
		}

		/// <summary>
		/// Gets or sets item priority in calendar for force items.
		/// </summary>
		public int ForcePriority
		{
			get { return forcePriority; }
			set { forcePriority = value; }
		}

		/// <summary>
		/// Gets or sets actual lane position in calendar
		/// </summary>
		public int ActualListLane
		{
			get { return actualListLane; }
			set { actualListLane = value; }
		}
	}
}
