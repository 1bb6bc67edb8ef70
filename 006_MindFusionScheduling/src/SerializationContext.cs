/*
 * Carries the target schedule and a file version through loading: it creates items and resources
 * from class ids, and it maps string ids to the schedule's contacts, resources, locations and
 * tasks. To create an object, it first looks up the class id in the ClsidTable and calls a
 * parameterless constructor. If that gives nothing, it falls back to the schedule's instantiate
 * handlers, and it throws if both give nothing.
 */
using System;
using System.Collections.Specialized;

namespace MindFusion.Scheduling
{
	public class SerializationContext
	{
		private Schedule _schedule;
		private int _version;

		internal SerializationContext(Schedule schedule, int fileVersion)
		{
			_schedule = schedule;
			_version = fileVersion;
		}

		/// <summary>
		/// With no version given, the version is set to 6.
		/// </summary>
		public SerializationContext(Schedule schedule) : this(schedule, 6)
		{
		}

		internal Item InstantiateItem(string classId)
		{
			Item item = null;
			if (Schedule.ClsidTable.Contains(classId))
			{
				ClassDescriptor clsid = Schedule.ClsidTable[classId] as ClassDescriptor;
				// This finds only public parameterless constructors. If there is none, or the new
				// object is not an Item (the as cast then yields null), the fallback below runs.
				System.Reflection.ConstructorInfo ci = clsid.ClassType.GetConstructor(new Type[] { });
				if (ci != null)
					item = ci.Invoke(new object[] { }) as Item;
			}

			if (item == null)
			{
				// The schedule's handlers get a chance to build class ids the table does not
				// cover.
				item = _schedule.RaiseInstantiateItem(classId);
			}
			if (item == null)
			{
				throw new InvalidOperationException(string.Format("Failed to instantiate item with class id '{0}'.", classId));
			}

			return item;
		}

		internal Resource InstantiateResource(string classId)
		{
			Resource r = null;
			if (Schedule.ClsidTable.Contains(classId))
			{
				ClassDescriptor clsid = Schedule.ClsidTable[classId] as ClassDescriptor;
				System.Reflection.ConstructorInfo ci = clsid.ClassType.GetConstructor(new Type[] { });
				if (ci != null)
					r = ci.Invoke(new object[] { }) as Resource;
			}

			if (r == null)
			{
				r = _schedule.RaiseInstantiateResource(classId);
			}
			if (r == null)
			{
				throw new InvalidOperationException(string.Format("Failed to instantiate resource with class id '{0}'.", classId));
			}

			return r;
		}

		[Obsolete]
		internal ContactCollection GetContacts(StringCollection strings)
		{
			ContactCollection cc = new ContactCollection();
			// Ids are resolved in order through the schedule's Contacts indexer, so the result
			// keeps the input order.
			foreach (string id in strings)
			{
				cc.Add(_schedule.Contacts[id]);
			}
			return cc;
		}

		[Obsolete]
		internal ResourceCollection GetResources(StringCollection strings)
		{
			ResourceCollection rc = new ResourceCollection();
			foreach (string id in strings)
			{
				rc.Add(_schedule.Resources[id]);
			}
			return rc;
		}

		[Obsolete]
		internal Location GetLocation(string id)
		{
			// An empty id means no location, so the method returns null without a lookup.
			if (id == "") return null;
			return _schedule.Locations[id];
		}

		[Obsolete]
		internal Task GetTask(string id)
		{
			if (id == "") return null;
			return _schedule.Tasks[id];
		}

		public int FileVersion
		{
			get
			{
				return _version;
			}
		}

		public Schedule Schedule
		{
			get { return _schedule; }
		}
	}
}
