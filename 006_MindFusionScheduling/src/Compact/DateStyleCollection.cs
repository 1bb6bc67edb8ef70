using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Drawing.Design;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents a set of styles for scheduling spans.
	/// </summary>
	[
		Editor(typeof(CollectionEditor), typeof(UITypeEditor))
	]
	public class DateStyleCollection : CollectionBase
	{
		/// <summary>
		/// Adds a style declaration to the collection.
		/// </summary>
		/// <param name="style">The style to add.</param>
		public void Add(DateStyle style)
		{
			// No null or duplicate check, so the same style may be added more than once.
			InnerList.Add(style);
		}

		/// <summary>
		/// Removes a style from the collection.
		/// </summary>
		/// <param name="style">The specific style to remove.</param>
		public void Remove(DateStyle style)
		{
			// Only the first occurrence is removed; a style that is not present is ignored.
			InnerList.Remove(style);
		}

		/// <summary>
		/// Gets the index of a style in the collection.
		/// </summary>
		/// <param name="style">The style to locate.</param>
		/// <returns>The zero-based index of the day style, within the
		/// collection, if found; otherwise, -1.</returns>
		public int IndexOf(DateStyle style)
		{
			return InnerList.IndexOf(style);
		}

		/// <summary>
		/// Inserts a style in the collection.
		/// </summary>
		/// <param name="index">The index of the style.</param>
		/// <param name="style">The style to insert.</param>
		public void Insert(int index, DateStyle style)
		{
			InnerList.Insert(index, style);
		}

		/// <summary>
		/// Gets whether the collection contains a style.
		/// </summary>
		/// <param name="style">The style to locate.</param>
		/// <returns>True if the collection contains the provided style.</returns>
		public bool Contains(DateStyle style)
		{
			return InnerList.Contains(style);
		}

		/// <summary>
		/// Copies the elements from the current instance at the end of the specified collection. 
		/// </summary>
		/// <param name="collection">The target DateStyleCollection to which the elements are copied to.</param>
		/// <param name="index">The starting index of the array, where the elements to be copied should be placed.</param>
		public void CopyTo(DateStyleCollection collection, int index)
		{
			// Each style goes in at successive positions starting at index, so styles already in
			// the target from that position on shift after the copied block. Example: copying
			// [A,B] into [X,Y] at 1 gives [X,A,B,Y].
			foreach(DateStyle style in InnerList)
				collection.Insert(index++, style);
		}

		/// <summary>
		/// Gets/sets a style at a specified index.
		/// </summary>
		public DateStyle this[int index]
		{
			get
			{
				// Returns null for an element that is not a DateStyle, but an index out of range
				// still throws.
				return InnerList[index] as DateStyle;
			}
			set
			{
				InnerList[index] = value;
			}
		}
	}
}
