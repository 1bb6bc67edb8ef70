using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml.Serialization;

namespace MindFusion.Scheduling
{
	///<summary>Represents a collection of Contact objects.</summary>
	///<seealso cref="Contact">Contact Class</seealso>
	public sealed class ContactCollection : CollectionBase
	{
		///<summary>Creates a new instance of the ContactCollection class.</summary>
		public ContactCollection()
			: base()
		{
		}

		///<summary>Adds an item to the contact collection.</summary>
		///<param name="contact">The contact to add.</param>
		public void Add(Contact contact)
		{
			// The list changes first, then ContactAdded, then Changed. ContactAdded handlers
			// therefore already find the contact in the list, and Changed is always the last
			// notice.
			List.Add(contact);
			OnContactAdded(new ResourceEventArgs(contact));
			OnChanged(EventArgs.Empty);
		}

		///<summary>Inserts an item into the contact collection.</summary>
		///<param name="index">The index at which to insert the contact.</param>
		///<param name="contact">The contact to insert.</param>
		public void Insert(int index, Contact contact)
		{
			List.Insert(index, contact);
			OnContactAdded(new ResourceEventArgs(contact));
			OnChanged(EventArgs.Empty);
		}

		///<summary>Removes an item from the contact collection.</summary>
		///<param name="contact">The contact to remove.</param>
		public void Remove(Contact contact)
		{
			// Remove and Clear raise only Changed. ContactAdded fires only for Add, Insert and the
			// index setter.
			List.Remove(contact);
			OnChanged(EventArgs.Empty);
		}

		///<summary>Removes all items from the contact collection.</summary>
		public new void Clear()
		{
			List.Clear();
			OnChanged(EventArgs.Empty);
		}

		///<summary>Gets or sets the contact at a given index.</summary>
		///<param name="index">Index of the contact to retrieve or set.</param>
		///<returns>The contact on the specified position.</returns>
		public Contact this[int index]
		{
			get { return List[index] as Contact; }
			set
			{
				// The new contact is reported as added. The contact it replaced gets no notice of
				// its own.
				List[index] = value;
				OnContactAdded(new ResourceEventArgs(value));
				OnChanged(EventArgs.Empty);
			}
		}

		///<summary>Gets the contact with the given id.</summary>
		///<returns>The contact with the specified ID.</returns>
		public Contact this[string id]
		{
			get
			{
				// Linear search by Id. The first match wins if ids repeat, and null is returned
				// when none matches.
				foreach (Contact cur in List)
					if (cur.Id == id)
						return cur;
				return null;
			}
		}

		///<summary>Determines whether the collection contains a specified contact.</summary>
		///<param name="contact">The contact to check for.</param>
		///<returns>True if the specified contact is in the collection.</returns>
		public bool Contains(Contact contact)
		{
			return List.Contains(contact);
		}

		///<summary>Determines whether the collection contains a specified contact.</summary>
		///<param name="contactId">The Id of the contact to check for.</param>
		///<returns>True if a contact with the specified ID exists in the collection.</returns>
		public bool Contains(string contactId)
		{
			// Uses the same first-match Id comparison as the string indexer.
			foreach (Contact cur in List)
				if (cur.Id == contactId)
					return true;
			return false;
		}

		[Obsolete]
		internal StringCollection GetIdentifiers()
		{
			StringCollection result = new StringCollection();

			foreach (Contact cur in List)
				result.Add(cur.Id);

			return result;
		}

		private void OnChanged(EventArgs e)
		{
			if (Changed != null)
				Changed(this, e);
		}

		///<summary>Occurs when the contact collection is changed.</summary>
		///<remarks>An instance of the EventArgs class is passed to information about the event.</remarks>
		public event EventHandler Changed;

		private void OnContactAdded(ResourceEventArgs e)
		{
			if (ContactAdded != null)
				ContactAdded(this, e);
		}

		/// <summary>
		/// Internal, so only code inside the library can subscribe.
		/// </summary>
		internal event ResourceEventHandler ContactAdded;
	}
}
