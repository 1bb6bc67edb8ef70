namespace MindFusion.Scheduling
{
	using System;
	using System.Collections;

	/// <summary>
	/// List of items.
	/// </summary>
	public sealed class ItemCollection : CollectionBase
	{
		/// <summary>
		/// Creates a new empty collection of items.
		/// </summary>
		public ItemCollection() : this(false)
		{
		}

		/// <summary>
		/// Creates a new empty collection of items. For internal use only.
		/// </summary>
		internal ItemCollection(bool silent)
		{
			// When silent, the collection never subscribes to item events, so only Changed is
			// raised and no item event is forwarded through this collection.
			_silent = silent;
		}

		/// <summary>
		/// Creates a deep copy of the item collection.
		/// </summary>
		/// <returns>Deep copy of the item collection.</returns>
		internal object Clone()
		{
			// The copy is silent and shares the same Item instances; only the list is new, so
			// changes to an item show through both collections.
			ItemCollection clone = new ItemCollection(true);
			foreach (Item child in this.InnerList)
			{
				// Adding to InnerList skips Add, so the copy neither subscribes to the items nor
				// raises Changed while it is filled.
				clone.InnerList.Add(child);
			}
			return clone;
		}

		/// <summary>
		/// Occurs when an item is added, removed or changed.
		/// </summary>
		public event EventHandler Changed;

		/// <summary>
		/// Adds an item to the collection.
		/// </summary>
		/// <param name="item">Item to be added to the collection.</param>
		public void Add(Item item)
		{
			// The item is stored before the handlers are attached, so if List.Add throws, the
			// collection never subscribes to it.
			this.List.Add (item);
			if (!_silent)
			{
				// These five subscriptions must match the five removals in Remove, RemoveAt, Clear
				// and the indexer setter, or a removed item keeps forwarding its events here.
				item.ExceptionCreated += new EventHandler(OnItemExceptionCreated);
				item.RecurrenceReset += new EventHandler(OnItemRecurrenceReset);
				item.StartTimeChanged += new ItemTimeEventHandler(OnItemStartTimeChanged);
				item.EndTimeChanged += new ItemTimeEventHandler(OnItemEndTimeChanged);
				item.VisualsChanged += new EventHandler(OnItemVisualsChanged);
			}
			OnChanged (EventArgs.Empty);
		}

		/// <summary>
		/// Adds items in the supplied collection to this collection.
		/// </summary>
		/// <param name="items">Collection of items to add.</param>
		public void AddRange(ItemCollection items)
		{
			// Adding the collection to itself throws, because Add changes the list that is being
			// enumerated.
			foreach (Item item in items)
			{
				this.Add(item);
			}
		}

		/// <summary>
		/// Inserts an item.
		/// </summary>
		/// <param name="index">Item index.</param>
		/// <param name="item">Item to be inserted.</param>
		public void Insert(int index, Item item)
		{
			this.List.Insert (index, item);
			if (!_silent)
			{
				item.ExceptionCreated += new EventHandler(OnItemExceptionCreated);
				item.RecurrenceReset += new EventHandler(OnItemRecurrenceReset);
				item.StartTimeChanged += new ItemTimeEventHandler(OnItemStartTimeChanged);
				item.EndTimeChanged += new ItemTimeEventHandler(OnItemEndTimeChanged);
				item.VisualsChanged += new EventHandler(OnItemVisualsChanged);
			}
			OnChanged (EventArgs.Empty);
		}

		/// <summary>
		/// Removes an item from the collection.
		/// </summary>
		/// <param name="item">Item element.</param>
		public void Remove(Item item)
		{
			// Removing an item that is not in the list leaves the list as it is, but the handlers
			// are still detached and Changed is still raised.
			this.List.Remove (item);
			if (!_silent)
			{
				item.ExceptionCreated -= new EventHandler(OnItemExceptionCreated);
				item.RecurrenceReset -= new EventHandler(OnItemRecurrenceReset);
				item.StartTimeChanged -= new ItemTimeEventHandler(OnItemStartTimeChanged);
				item.EndTimeChanged -= new ItemTimeEventHandler(OnItemEndTimeChanged);
				item.VisualsChanged -= new EventHandler(OnItemVisualsChanged);
			}
			OnChanged (EventArgs.Empty);
		}

		/// <summary>
		/// Accesses an item within the collection.
		/// </summary>
		public Item this [int index]
		{
			get 
			{
				return this.List[index] as Item;
			}
            set
            {
                // The old item is read before it is overwritten so that its handlers can be
                // detached afterwards.
                Item item = this.List[index] as Item;
                this.List[index] = value;
                if (!_silent)
                {
                    // The old item and the new value are both used without a null check, so a null
                    // at either end fails here after the list has already been changed.
                    item.ExceptionCreated -= new EventHandler(OnItemExceptionCreated);
                    item.RecurrenceReset -= new EventHandler(OnItemRecurrenceReset);
                    item.StartTimeChanged -= new ItemTimeEventHandler(OnItemStartTimeChanged);
                    item.EndTimeChanged -= new ItemTimeEventHandler(OnItemEndTimeChanged);
                    item.VisualsChanged -= new EventHandler(OnItemVisualsChanged);

                    value.ExceptionCreated += new EventHandler(OnItemExceptionCreated);
                    value.RecurrenceReset += new EventHandler(OnItemRecurrenceReset);
                    value.StartTimeChanged += new ItemTimeEventHandler(OnItemStartTimeChanged);
                    value.EndTimeChanged += new ItemTimeEventHandler(OnItemEndTimeChanged);
                    value.VisualsChanged += new EventHandler(OnItemVisualsChanged);
                }
                OnChanged(EventArgs.Empty);
            }
		}

		/// <summary>
		/// Accesses an item within the collection.
		/// </summary>
		public Item this [string id]
		{
			get
			{
				return FromId(id);
			}
		}

		/// <summary>
		/// Removes an item from the collection.
		/// </summary>
		/// <param name="index">Index of the item to remove.</param>
		public void RemoveAt(int index)
		{
			// The item is read before RemoveAt, because once the slot is gone it can no longer be
			// reached to detach its handlers.
			Item item = this.List[index] as Item;
			this.List.RemoveAt(index);
			if (!_silent)
			{
				item.ExceptionCreated-= new EventHandler(OnItemExceptionCreated);
				item.RecurrenceReset-= new EventHandler(OnItemRecurrenceReset);
				item.StartTimeChanged-= new ItemTimeEventHandler(OnItemStartTimeChanged);
				item.EndTimeChanged-= new ItemTimeEventHandler(OnItemEndTimeChanged);
				item.VisualsChanged -= new EventHandler(OnItemVisualsChanged);
			}
			OnChanged (EventArgs.Empty);
		}

		/// <summary>
		/// Removes all items from the collection.
		/// </summary>
		public void Clear()
		{
			if (!_silent)
			{
				// Handlers are detached before the list is emptied; after Clear the items could no
				// longer be enumerated.
				foreach (Item item in this.List)
				{
					item.ExceptionCreated-= new EventHandler(OnItemExceptionCreated);
					item.RecurrenceReset-= new EventHandler(OnItemRecurrenceReset);
					item.StartTimeChanged-= new ItemTimeEventHandler(OnItemStartTimeChanged);
					item.EndTimeChanged-= new ItemTimeEventHandler(OnItemEndTimeChanged);
					item.VisualsChanged -= new EventHandler(OnItemVisualsChanged);
				}
			}
			this.List.Clear();
			OnChanged (EventArgs.Empty);
		}

		/// <summary>
		/// Gets the index of a specific item.
		/// </summary>
		/// <param name="item">Item element.</param>
		/// <returns>Index of the item in the collection.</returns>
		public int IndexOf(Item item)
		{
			return this.List.IndexOf(item);
		}

		/// <summary>
		/// Returns whether the collection contains the sepcified item.
		/// </summary>
		/// <param name="item">Item element.</param>
		/// <returns>True if item is in the collection, else returns false.</returns>
		public bool Contains(Item item)
		{
			return this.List.Contains(item);
		}

		/// <summary>
		/// Returns whether the collection contains an item with the specified 
		/// identifier.
		/// </summary>
		/// <param name="id">Identifier of the element.</param>
		/// <returns>True if the collection contains an item with the specified id, 
		/// else false.</returns>
		public bool Contains(string id)
		{
			return FromId(id) != null;
		}

		/// <summary>
		/// This is a linear search that returns the first item whose Id matches, or null when
		/// nothing matches, so lookup by id costs O(n).
		/// </summary>
		private Item FromId(string id)
		{
			foreach (Item item in this.List)
			{
				if (item.Id == id)
					return item;
			}
			return null;
		}

		private void OnChanged (EventArgs e)
		{
			if (Changed != null)
				Changed(this, e);
		}

        internal event ItemEventHandler ExceptionCreated;
        private void OnItemExceptionCreated(object sender, EventArgs e)
        {
            // The sender is passed on as the Item, and it becomes null if the sender is not an
            // Item.
            OnExceptionCreated(new ItemEventArgs(sender as Item));
        }
        private void OnExceptionCreated(ItemEventArgs e)
        {
            if (ExceptionCreated != null)
                ExceptionCreated(this, e);
        }

        internal event ItemEventHandler RecurrenceReset;
        private void OnItemRecurrenceReset(object sender, EventArgs e)
        {
            OnRecurrenceReset(new ItemEventArgs(sender as Item));
        }
        private void OnRecurrenceReset(ItemEventArgs e)
        {
            if (RecurrenceReset != null)
                RecurrenceReset(this, e);
        }

        internal event ItemTimeEventHandler ItemStartTimeChanged;
        private void OnItemStartTimeChanged(object sender, ItemTimeEventArgs e)
        {
            OnItemStartTimeChanged(e);
        }
        private void OnItemStartTimeChanged(ItemTimeEventArgs e)
        {
            if (ItemStartTimeChanged != null)
                ItemStartTimeChanged(this, e);
        }

        internal event ItemTimeEventHandler ItemEndTimeChanged;
        private void OnItemEndTimeChanged(object sender, ItemTimeEventArgs e)
        {
            OnItemEndTimeChanged(e);
        }
        private void OnItemEndTimeChanged(ItemTimeEventArgs e)
        {
            if (ItemEndTimeChanged != null)
                ItemEndTimeChanged(this, e);
        }


        internal event ItemEventHandler ItemVisualsChanged;
        private void OnItemVisualsChanged(object sender, EventArgs e)
        {
            OnItemVisualsChanged(new ItemEventArgs(sender as Item));
        }
        private void OnItemVisualsChanged(ItemEventArgs e)
        {
            if (ItemVisualsChanged != null)
                ItemVisualsChanged(this, e);
        }

        private bool _silent = false;

	}
}
