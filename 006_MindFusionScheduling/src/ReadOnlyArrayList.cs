using System;
using System.Collections;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// For internal use only.
	/// </summary>
	internal class ReadOnlyArrayList : ArrayList 		
	{
		private ArrayList _list;

        /// <summary>
        /// For internal use only.
        /// </summary>
        public ReadOnlyArrayList(System.Collections.ArrayList list)
        {
            // The wrapped list is held by reference, so changes made through the original list
            // remain visible through this wrapper.
            _list = list;
        }

		#region ArrayList Members

        /// <summary>
		/// For internal use only.
		/// </summary>
        public override int Add(object value)
        {
            // Add, insert, remove, reverse, sort and trim all throw, which keeps the wrapped list
            // unchanged through this view.
            throw new NotSupportedException();
        }

        /// <summary>
		/// For internal use only.
		/// </summary>
		public override void AddRange(ICollection c)
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override int BinarySearch(int index, int count, object value, IComparer comparer)
        {
            return _list.BinarySearch(index, count, value, comparer);
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Clear()
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override object Clone()
        {
            // The clone first shares the source list, then gets its own shallow copy, so later
            // changes to the original no longer show through the clone.
            ReadOnlyArrayList list = new ReadOnlyArrayList(_list);
            list._list = _list.Clone() as ArrayList;

            return list;
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override bool Contains(object item)
        {
            return _list.Contains(item);
        }

		/// <summary>
        /// For internal use only.
		/// </summary>
        public override void CopyTo(int index, Array array, int arrayIndex, int count)
        {
            _list.CopyTo(index, array, arrayIndex, count);
        }

		/// <summary>
        /// For internal use only.
		/// </summary>
        public override void CopyTo(Array array)
        {
            _list.CopyTo(array);
        }

		/// <summary>
        /// For internal use only.
		/// </summary>
        public override void CopyTo(Array array, int arrayIndex)
        {
            _list.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// For internal use only.
        /// </summary>
        public override int Capacity
        {
            get { return _list.Capacity; }
            set { throw new NotSupportedException(); }
        }

        /// <summary>
        /// For internal use only.
        /// </summary>
		public override int Count
        {
            get { return _list.Count; }
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override IEnumerator GetEnumerator()
        {
            return _list.GetEnumerator();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override int IndexOf(object value)
        {
            // Searches the whole list by delegating to the ranged overload with the wrapped list's
            // current count.
            return IndexOf (value, 0, Count);
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override int IndexOf(object value, int startIndex, int count)
        {
            return _list.IndexOf(value, startIndex, count);
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Insert(int index, object value)
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void InsertRange(int index, ICollection c)
        {
            throw new NotSupportedException();
        }

        #region Removal Methods
		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Remove(object obj)
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void RemoveAt(int index)
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void RemoveRange(int index, int count)
        {
            throw new NotSupportedException();
        }
        #endregion

        #region Reversal Methods
		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Reverse()
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Reverse(int index, int count)
        {
            throw new NotSupportedException();
        }
        #endregion 

        #region Sorting Methods
		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Sort()
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Sort(int index, int count, IComparer comparer)
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void Sort(IComparer comparer)
        {
            throw new NotSupportedException();
        }
        #endregion
		
		/// <summary>
		/// For internal use only.
		/// </summary>
		public override void TrimToSize()
        {
            throw new NotSupportedException();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override object[] ToArray()
        {
            return _list.ToArray();
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override System.Array ToArray(Type type)
        {
            return _list.ToArray(type);
        }

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override bool IsFixedSize
		{
			// Reports a fixed size even though the wrapped list can still grow through its own
			// reference.
			get { return true; }
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override bool IsReadOnly
		{
			get { return true; }
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override bool IsSynchronized
		{
			get { return _list.IsSynchronized; }
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		public override object SyncRoot
		{
			get { return _list.SyncRoot; }
		}

        /// <summary>
        /// For internal use only.
        /// </summary>
        public override object this[int index]
        {
            // Reads pass through to the wrapped list, while writes through the indexer are
            // rejected.
            get { return _list[index]; }
            set { throw new NotSupportedException(); }
        }
        #endregion
    }
}
