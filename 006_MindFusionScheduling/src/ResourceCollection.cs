using System;
using System.Collections;
using System.Collections.Specialized;
using System.Security.Permissions;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Represents a collection of Resource objects.
	/// </summary>
	public sealed class ResourceCollection : System.Collections.CollectionBase
	{
		/// <summary>
		/// Public constructor.
		/// </summary>
		public ResourceCollection()
		{
		}

		/// <summary>
		/// Adds a new resource to the collection.
		/// </summary>
		public void Add(Resource resource)
		{
			List.Add(resource);
			OnResourceAdded(new ResourceEventArgs(resource));
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Inserts a new resource to the collection.
		/// </summary>
		public void Insert(int index, Resource resource)
		{
			List.Insert(index, resource);
			// ResourceAdded fires only after the resource is in the list, and Changed fires after
			// it.
			OnResourceAdded(new ResourceEventArgs(resource));
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Removes a resource from the collection.
		/// </summary>		
		public void Remove(Resource resource)
		{
			// No ResourceAdded-style event is raised for removal; only Changed fires, and it fires
			// even when the resource was not in the list.
			List.Remove(resource);
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Clears this collection.
		/// </summary>
		public void Clear()
		{
			// This hides CollectionBase.Clear so that listeners get Changed.
			List.Clear();
			OnChanged(EventArgs.Empty);
		}

		/// <summary>
		/// Gets or sets the resource at the specified index.
		/// </summary>
		public Resource this[int index]
		{
			get { return (List[index] as Resource); }
			set
			{
				// Replacing an item raises ResourceAdded for the new value. The resource it
				// replaces gets no event.
				List[index] = value;
				OnResourceAdded(new ResourceEventArgs(value));
				OnChanged(EventArgs.Empty);
			}
		}

		/// <summary>
		/// Gets the resource with specified id
		/// </summary>
		public Resource this[string id]
		{
			get
			{
				// This is a linear search that returns the first match, so null is returned when
				// the id is not found. If ids repeat, the later ones are never reached.
				foreach (Resource r in List)
					if (r.Id == id)
						return r;
				
				return null;
			}
		}

		/// <summary>
		/// Checks whether the collection contains a specific resource.
		/// </summary>
		public bool Contains(Resource resource)
		{
			return List.Contains(resource);
		}

		/// <summary>
		/// Checks whether the collection contains a resource with such id.
		/// </summary>	
		public bool Contains(string resourceId)
		{
			// This uses the same first-match linear search as the string indexer.
			foreach (Resource r in List)
				if (r.Id == resourceId)
					return true;
			return false;
		}

		/// <summary>
		/// Collects identifiers of all resources in the collection.
		/// </summary>
		[Obsolete]
		internal StringCollection GetIdentifiers()
		{
			StringCollection result = new StringCollection();
			foreach (Resource r in List)
				result.Add(r.Id);

			return result;
		}

		public event EventHandler Changed;
		private void OnChanged(EventArgs e)
		{
			if (Changed != null)
				Changed(this, e);
		}

		internal event ResourceEventHandler ResourceAdded;
		private void OnResourceAdded(ResourceEventArgs e)
		{
			if (ResourceAdded != null)
				ResourceAdded(this, e);
		}
	}
}
