using System;
using System.Collections;
using System.ComponentModel.Design.Serialization;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents a collection of dates.
	/// </summary>
	public sealed class DateCollection : System.Collections.CollectionBase
	{
		#region Construction
		/// <summary>
		/// Initializes a new instance of the <b>DateCollection</b> class.
		/// </summary>
		public DateCollection()
		{
			_notify = true;
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Removes all dates from the collection.
		/// </summary>
		public void Clear()
		{
			base.InnerList.Clear();
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Adds a new date to the collection.
		/// </summary>
		/// <param name="date">Date to add.</param>
		public void Add(DateTime date)
		{
			// Only the date part is stored, so two times on the same day count as duplicates and
			// the second Add is ignored without an error.
			DateTime newDate = date.Date;

			if (Contains(newDate)) 
				return;

			base.InnerList.Add(newDate);
			
			OnChanged(EventArgs.Empty);
		}
		
		/// <summary>
		/// Removes a date from the collection.
		/// </summary>
		/// <param name="date">Date to remove.</param>
		/// <remarks>If the collection doesn't contain the specified date
		/// no exceptions are thrown.</remarks>
		public void Remove(DateTime date)
		{
			// Removing a date that is not present still raises Changed, and the list is still
			// re-sorted.
			base.InnerList.Remove(date.Date);
			
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Removes a date with specified index.
		/// </summary>
		/// <param name="index">Index of the date to remove.</param>
		public void RemoveAt(int index)
		{
			base.InnerList.RemoveAt(index);
			
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Returns the index of the specified date.
		/// </summary>
		/// <param name="date">Date to search for.</param>
		/// <returns>Index of the date or -1 if the specified date
		/// is not contained in the collection.</returns>
		public int IndexOf(DateTime date)
		{
			return base.InnerList.IndexOf(date.Date);
		}

		/// <summary>
		/// Inserts a date in the collection.
		/// </summary>
		/// <param name="index">Zero-based position of the date.</param>
		/// <param name="date">Date to insert.</param>
		public void Insert(int index, DateTime date)
		{
			DateTime newDate = date.Date;

			if (Contains(newDate)) 
				return;

			// The index only decides where the date goes for a moment: OnChanged re-sorts the
			// list, so the position is not kept.
			base.InnerList.Insert(index, newDate);
			
			OnChanged(EventArgs.Empty);
		}
		
		/// <summary>
		/// Returns whether a specified date is contained
		/// in the collection.
		/// </summary>
		/// <param name="date">Date to search for.</param>
		/// <returns>True if the date is contained in the 
		/// collection, otherwise false.</returns>
		public bool Contains(DateTime date)
		{
			return base.InnerList.Contains(date.Date);
		}

		/// <summary>
		/// Copies the contents of the collection to
		/// another collection.
		/// </summary>
		/// <param name="collection">Target collection.</param>
		/// <param name="index">The starting position of the copied
		/// items in the target collection.</param>
		public void CopyTo(DateCollection collection, int index)
		{
			// Each date is inserted into the target, which truncates to whole days and skips
			// duplicates. The target re-sorts after every insert and raises its own Changed
			// events.
			foreach(DateTime date in base.InnerList)
			{
				collection.Insert(index++, date);
			}
			
			OnChanged(EventArgs.Empty);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Dates are shifted in place without truncating, re-sorting or notifying. A span that is
		/// not whole days leaves entries that are not at midnight.
		/// </summary>
		internal void Adjust(TimeSpan span)
		{
			for(int i = 0; i < base.InnerList.Count; i++)
			{
				DateTime original = (DateTime)base.InnerList[i];
				original += span;
				base.InnerList[i] = original;
			}
		}

		/// <summary>
		/// These overrides cover changes made through the IList interface of CollectionBase, which
		/// bypass the typed methods above.
		/// </summary>
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			OnChanged(EventArgs.Empty);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete (index, value);
			OnChanged(EventArgs.Empty);
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete (index, value);
			OnChanged(EventArgs.Empty);
		}

		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			base.OnSetComplete (index, oldValue, newValue);
			OnChanged(EventArgs.Empty);
		}

		private void OnChanged(EventArgs e)
		{
			// Sorting runs on every change, even when Notify is false, so the collection stays
			// ordered by date.
			base.InnerList.Sort(new DateComparer());

			if (_changed != null && _notify)
				_changed(this, e);
		}

		event EventHandler _changed;

		internal event EventHandler Changed
		{ add	{ _changed += value; } remove { _changed -= value;} }
		#endregion

		#region Public Properties
		/// <summary>
		/// Gets or sets the date with the specified index.
		/// </summary>
		public DateTime this[int index]
		{
			get
			{
				return (DateTime)base.InnerList[index];
			}
			// Assigning a date that already exists at another index is ignored without an error.
			// Assigning the same date to its own index is allowed.
			set
			{
				DateTime newDate = value.Date;

				int idx = IndexOf(newDate);
				if (idx != -1 && idx != index)
					return;

				base.InnerList[index] = newDate;
			
				OnChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// When Notify is false, the Changed event is suppressed but the list is still sorted. This
		/// lets bulk updates avoid firing one event per change.
		/// </summary>
		bool _notify;

		internal bool Notify
		{
			get { return _notify; }
			set { _notify = value; }
		}
		#endregion
	}
}
