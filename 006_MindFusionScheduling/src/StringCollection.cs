using System;
using System.Collections;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Represents a collection of strings.
	/// </summary>
	/// <exclude />
    internal class StringCollection : CollectionBase
	{

		/// <summary>
		/// Default constructor.
		/// </summary>
		public StringCollection() {}

		/// <summary>
		/// Adds a string to the collection.
		/// </summary>
		/// <param name="value">The string to add.</param>
		public int Add(string value)
		{
			// Every change raises Changed after the inner list is updated, so handlers see the new
			// contents.
			int ret = InnerList.Add(value);	
			OnChanged(EventArgs.Empty);
			return ret;
		}

		/// <summary>
		/// Adds the specified range of strings to the collection.
		/// </summary>
		/// <param name="value">The array of strings to be added.</param>
		public void AddRange(string[] value)
		{
			// A single Changed event is raised for the whole range, not one per string.
			InnerList.AddRange( value );
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Removes all the strings in this collection.
		/// </summary>
		public new void Clear()
		{
			// Hides the base Clear so clearing also raises Changed.
			InnerList.Clear();			
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Checks if this collection contains the specified entry.
		/// </summary>
		/// <param name="value">The entry to look for.</param>
		/// <returns>True if the entry was found, otherwise false.</returns>
		public bool Contains(string value)
		{
			return InnerList.Contains( value );
		}		

		/// <summary>
		/// Searchs for the specified entry.
		/// </summary>
		/// <param name="value">The entry to find.</param>
		/// <returns>The zero-based index of the entry.</returns>
		public int IndexOf(string value)
		{
			return InnerList.IndexOf( value );
		}

		/// <summary>
		/// Inserts the specified entry to this collection at the specified
		/// index.
		/// </summary>
		/// <param name="index">Entry index.</param>
		/// <param name="value">Entry to insert.</param>
		public void Insert(int index, string value)
		{
			InnerList.Insert( index, value );			
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Removes the specified entry from this collection.
		/// </summary>
		/// <param name="value">Entry to remove.</param>
		public void Remove(string value)
		{
			// Changed is raised even when the string is not present and nothing was removed.
			InnerList.Remove( value );	
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Removes an entry from this collection.
		/// </summary>
		/// <param name="index">The zero-based index of entry to remove</param>
		public new void RemoveAt(int index)
		{
			// Hides the base RemoveAt so removing by index also raises Changed.
			InnerList.RemoveAt( index );
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Notifies clients for any change to this collection.
		/// </summary>
		/// <param name="e">Event arguments.</param>
		internal void OnChanged(EventArgs e)
		{
			// Tested for null first so raising the event with no subscribers does nothing.
			if (Changed != null)
                Changed(this, e);
		}

		/// <summary>
		/// Gets or sets strings in this collection by specified index.
		/// </summary>
		public string this[int index]
		{
			get
			{
				// The as cast returns null for anything that is not a string.
				return InnerList[index] as string;
			}
			set
			{
				InnerList[index] = value;
				OnChanged(EventArgs.Empty);
			}
		}
		
		internal event EventHandler Changed;
	}
}
