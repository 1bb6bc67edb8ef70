/*
 * Drives an interactive move or resize of one or more schedule items. The constructor snapshots
 * each item's times, references, attached data and recurrence state so Cancel can restore them. It
 * can also ask the calendar up front to confirm modification. The first Update only records the
 * anchor date, all-day flag and references under the mouse. Later Updates snap the pointer date,
 * derive a time shift or new duration, let the calendar confirm or adjust each item's new range,
 * and apply it unless disabled zones block it. Complete raises modified, lane and created events,
 * or falls back to Cancel when modification is blocked.
 */
using System.Collections;
using System.Drawing;
using MindFusion.Scheduling;
using MindFusion.Drawing;
using System;

namespace MindFusion.Scheduling.Compact
{
	internal sealed class ItemTool : ITool
	{
		/// <summary>
		/// Set by Cancel and Complete. Update checks it after each confirm call and stops applying
		/// changes once the tool has ended.
		/// </summary>
		private	bool				done;
		private Calendar			calendar;
		/// <summary>
		/// Item under the mouse. Resize durations are measured on it and then applied to every item
		/// in the set.
		/// </summary>
		private	Item				active;
		private Item[]				items;
		/// <summary>
		/// Snapshot tables keyed by item, filled in the constructor and read back by Cancel and
		/// Complete.
		/// </summary>
		private Hashtable			initialStarts;
		private Hashtable			initialEnds;
		private Hashtable			initialContacts;
		private Hashtable			initialResources;
		private Hashtable			initialLocations;
		private Hashtable			initialTasks;
		private Hashtable			initialData;
		private Hashtable			initialRecurrenceState;
		private ItemToolAction		action;
		/// <summary>
		/// DateTime.MinValue means the anchor has not been taken yet. Afterwards it holds the date
		/// of the last applied position, so each change is measured from the previous applied step.
		/// </summary>
		private DateTime			date;
		private bool				allDay;
		private	Point				initialMouse;
		private	bool				changed;
		/// <summary>
		/// When true, Complete turns into Cancel. It is set by a refused initial confirmation, a
		/// refused update or an update that touches a dead zone, and recomputed on each changing
		/// Update.
		/// </summary>
		private	bool				noModify;
		private	TimeSpan			minLength;
		/// <summary>
		/// Used for items that were just created, so that cancelling removes them from the schedule
		/// instead of restoring times.
		/// </summary>
		private	bool				deleteOnCancel;
		private bool				deleteOnComplete;
		private bool				fireCreateOnComplete;
		/// <summary>
		/// Tells Complete and Cancel whether to raise modified or modification-canceled events.
		/// </summary>
		private bool				wasModified;
		/// <summary>
		/// True when any item in the set is locked. Update then does nothing for the whole set.
		/// </summary>
		private bool				locked;
		/// <summary>
		/// When true, dragging can move items to another contact, resource, location or task, and
		/// the original references are snapshotted.
		/// </summary>
		private bool				canChangeReference;
		private Contact				contact;
        private Resource			resource;
        private Location			location;
        private Task				task;

		public ItemTool(
			Calendar calendar			, Item active				,
			Item[] items				, ItemToolAction action		,
			Point initialMouse			, TimeSpan minLength		,
			bool canChangeReference		, bool deleteOnCancel		,
			bool deleteOnAccept			, bool fireCreateOnComplete	,
			bool fireInitialConfirmModify)
		{
			done = false;
			this.calendar = calendar;
			this.active = active;
			this.items = items;
			this.initialMouse = initialMouse;
			this.action = action;
			this.date = DateTime.MinValue;
			this.allDay = false;
			this.changed = false;
			this.noModify = false;
			this.minLength = minLength;
			this.deleteOnCancel = deleteOnCancel;
			this.deleteOnComplete = deleteOnAccept;
			this.fireCreateOnComplete = fireCreateOnComplete;
			this.wasModified = false;
			// A creation counts as a modification from the start, so Complete raises the modified
			// and created events even when the item was never dragged.
			if (this.fireCreateOnComplete) wasModified = true;
			this.locked = false;
			// One locked item is enough to freeze the set.
			foreach(Item item in items)
			{
				if (item.Locked)
				{
					locked = true;
					break;
				}
			}
			this.canChangeReference = canChangeReference;
			this.contact = null;
			this.resource = null;
			this.location = null;
			this.task = null;

			initialStarts		= new Hashtable();
			initialEnds			= new Hashtable();
			initialContacts		= new Hashtable();
			initialResources	= new Hashtable();
			initialLocations	= new Hashtable();
			initialTasks		= new Hashtable();
			initialData			= new Hashtable();
			initialRecurrenceState = new Hashtable();

			ContactCollection contacts;
			ResourceCollection resources;

			foreach(Item item in this.items)
			{
				this.initialStarts[item] = item.StartTime;
				initialEnds[item] = item.EndTime;

				// The references are copied into new collections so that the Clear calls made
				// during a drag do not empty the snapshot.
				if (this.canChangeReference)
				{
					contacts = new ContactCollection();
					foreach(Contact c in item.Contacts)
						contacts.Add(c);
					resources = new ResourceCollection();
					foreach(Resource r in item.Resources)
						resources.Add(r);
					initialContacts[item] = contacts;
					initialResources[item] = resources;
					initialLocations[item] = item.Location;
					initialTasks[item] = item.Task;
				}

				// A clone, so later lane changes on the live data do not alter the saved state.
				initialData[item] = calendar.GetItemData(item).Clone();
				initialRecurrenceState[item] = item.RecurrenceState;
			}

			// Asks for confirmation with the items' current, unchanged times. Any refusal marks
			// the drag as not allowed until an Update recomputes the flag.
			if (fireInitialConfirmModify)
			{
				bool check = true;

				foreach(Item item in items)
				{
					Item old = item;
					DateTime start = item.StartTime;
					DateTime end = item.EndTime;
					int lane = calendar.GetItemListLane(item);

					if (!calendar.ConfirmItemModify(old, ref start, ref end, ref lane,
						null, action == ItemToolAction.ResizeStart,
						action == ItemToolAction.ResizeEnd))
					{
						check = false;
					}
				}

				if (!check)
					noModify = true;
			}
		}

		#region Snapping
		
		/// <summary> Snap the time to the absolute time unit </summary>
		private DateTime SnapAbsolute(DateTime date, DateTime original)
		{
            // Snaps to the original time plus a whole number of SnapUnitCount units and picks the
            // nearer candidate. Example: unit Minute, count 15, original 10:00 and date 10:20 give
            // candidates 10:15 and 10:30, and 10:15 is returned.
            TimeUnit snapUnit = calendar.ResourceViewSettings.SnapUnit;
            int snapInterval = calendar.ResourceViewSettings.SnapUnitCount;

			// Month and Year leave this zero. Those units are handled by stepping through the
			// calendar instead, because their lengths vary.
			TimeSpan demand = TimeSpan.Zero;
			switch(snapUnit)
			{
				case TimeUnit.Second:
					demand = TimeSpans.FromSeconds(snapInterval);
					break;
				case TimeUnit.Minute:
					demand = TimeSpans.FromMinutes(snapInterval);
					break;
				case TimeUnit.Hour:
					demand = TimeSpans.FromHours(snapInterval);
					break;
				case TimeUnit.Day:
					demand = TimeSpans.FromDays(snapInterval);
					break;
				case TimeUnit.Week:
					demand = TimeSpans.FromDays(7 * snapInterval);
					break;
				case TimeUnit.Month:
					break;
				case TimeUnit.Year:
					break;
			}

			if (date == original)
				return date;

			if (date > original)
			{
				TimeSpan sub = date - original;
				long ms = 0, ns = 0;
				if (snapUnit != TimeUnit.Month && snapUnit != TimeUnit.Year)
				{
					// The offset is rounded down to a multiple of the interval (ms), and ns is the
					// next multiple up.
					ms = sub.Ticks - (sub.Ticks % demand.Ticks);
					ns = ms + demand.Ticks;
				}
				else
				{
					// Steps from the original in whole months or years until the date is reached
					// or passed. prevCurrent ends as the last step before the date and current as
					// the first step at or after it.
					DateTime current = original, prevCurrent = current;
					while (current < date)
					{
						prevCurrent = current;
						if (snapUnit == TimeUnit.Month)
						{
							// Uses a zero-based month so that year carry and wrap work with
							// division and modulo. For example, November (10) plus 3 becomes year
							// + 1 and month 1, which is February.
							int month = current.Month - 1;
							int year = current.Year;
							month = month + snapInterval;
							year = year + month / 12;
							month = (month % 12) + 1;
							// The day is clamped to the month's length. January 31 plus one month
							// becomes February 28 or 29, and later steps keep that smaller day.
							current = new DateTime(
								year, month, Math.Min(current.Day, DateTime.DaysInMonth(year, month)), current.Hour, current.Minute, current.Second, current.Millisecond);
						}
						else
						{
							current = new DateTime(
								current.Year + snapInterval, current.Month, Math.Min(current.Day, DateTime.DaysInMonth(current.Year + snapInterval, current.Month)), current.Hour, current.Minute, current.Second, current.Millisecond);
						}
					}

					ms = prevCurrent.Ticks - original.Ticks;
					ns = current.Ticks - original.Ticks;					
				}

				// Ties go to the farther candidate.
				if (ns - sub.Ticks > sub.Ticks - ms)
					return original + new TimeSpan(ms);
				else return original + new TimeSpan(ns);
			}
			else
			{	
				TimeSpan sub = original - date;
				long ps = 0, ms = 0;
				if (snapUnit != TimeUnit.Month && snapUnit != TimeUnit.Year)
				{
					// The mirror image of the forward case: ps is the shorter backward offset and
					// ms the longer one.
					ps = sub.Ticks - (sub.Ticks % demand.Ticks);
					ms = ps + demand.Ticks;
				}
				else
				{
					DateTime current = original, prevCurrent = current;
					while (current > date)
					{
						prevCurrent = current;
						if (snapUnit == TimeUnit.Month)
						{
							int month = current.Month - 1;
							int year = current.Year;
							month = month - snapInterval;
							while (month < 0)
							{
								month = month + 12;
								year--;
							}
							month = month + 1;
							current = new DateTime(
								year, month, Math.Min(current.Day, DateTime.DaysInMonth(year, month)), current.Hour, current.Minute, current.Second, current.Millisecond);
						}
						else
						{
							current = new DateTime(
								current.Year - snapInterval, current.Month, Math.Min(current.Day, DateTime.DaysInMonth(current.Year - snapInterval, current.Month)), current.Hour, current.Minute, current.Second, current.Millisecond);
						}
					}							

					ps = original.Ticks - prevCurrent.Ticks;
					ms = original.Ticks - current.Ticks;
				}

				// When the distances are equal, the farther step back wins.
				if (ms - sub.Ticks > sub.Ticks - ps)
					return original - new TimeSpan(ps);
				else return original - new TimeSpan(ms);
			}
		}

		/// <summary> Snap the time to the time unit </summary>
		private DateTime Snap(DateTime date, TimeUnit snapUnit)
		{
			// Rounds to the nearest boundary of the unit. The comparison is strict, so a time
			// exactly halfway goes to the later boundary.
			switch(snapUnit)
			{
				case TimeUnit.Second:
				{
					DateTime ds = new DateTime(date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_SECOND));
					DateTime es = ds + TimeSpans.FromSeconds(1);
					if (Math.Abs(date.Ticks - ds.Ticks) < Math.Abs(date.Ticks - es.Ticks))
						return ds;
					return es;
				}
				case TimeUnit.Minute:
				{
					DateTime dm = new DateTime(
						date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_MINUTE));
					DateTime em = dm + TimeSpans.FromMinutes(1);
					if (Math.Abs(date.Ticks - dm.Ticks) < Math.Abs(date.Ticks - em.Ticks))
						return dm;
					return em;
				}
				case TimeUnit.Hour:
				{
					DateTime dh = new DateTime(
						date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_HOUR));
					DateTime eh = dh + TimeSpans.FromHours(1);
					if (Math.Abs(date.Ticks - dh.Ticks) < Math.Abs(date.Ticks - eh.Ticks))
						return dh;
					return eh;
				}
				case TimeUnit.Day:
				{
					DateTime dd = new DateTime(
						date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_DAY));
					DateTime ed = dd + TimeSpans.Day;
					if (Math.Abs(date.Ticks - dd.Ticks) < Math.Abs(date.Ticks - ed.Ticks))
						return dd;
					return ed;
				}
				case TimeUnit.Week:
				{
					// Weeks start on the culture's first day of week. The date is floored to
					// midnight and then walked back at most six days.
					DayOfWeek dow = calendar.GetFormatInfo().FirstDayOfWeek;
					DateTime dw = new DateTime(
						date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_DAY));
					while(dw.DayOfWeek != dow)
						dw -= TimeSpans.Day;
					DateTime ew = dw + TimeSpans.Week;
					if (Math.Abs(date.Ticks - dw.Ticks) < Math.Abs(date.Ticks - ew.Ticks))
						return dw;
					return ew;
				}
				case TimeUnit.Month:
				{
					DateTime dm = new DateTime(
						date.Ticks - (date.Ticks % DatevalUtils.TICKS_IN_DAY));
					// Floors to the first of the month. The upper boundary adds the month's day
					// count, so March 20 snaps to April 1 (12 days away rather than 19).
					dm -= TimeSpans.FromDays(dm.Day - 1);
					DateTime em = dm + new TimeSpan(DateTime.DaysInMonth(date.Year, date.Month), 0,0,0);
					if (Math.Abs(date.Ticks - dm.Ticks) < Math.Abs(date.Ticks - em.Ticks))
						return dm;
					return em;
				}
				case TimeUnit.Year:
				{
					DateTime dy = new DateTime(date.Year, 1, 1);
					DateTime ey = new DateTime(date.Year + 1, 1, 1);
                    if (Math.Abs(date.Ticks - dy.Ticks) < Math.Abs(date.Ticks - ey.Ticks))
						return dy;
					return ey;
				}
				// Other units leave the date unchanged.
				default:
					return date;
			}
		}

		/// <summary> Snap the datetime to the closest date or time </summary>
		private DateTime Snap(DateTime date)
		{
            // Unit snapping applies only in the resource view.
            if (calendar.CurrentView != CalendarView.ResourceView)
				return date;

            TimeUnit snapUnit = calendar.ResourceViewSettings.SnapUnit;

			return Snap(date, snapUnit);
		}

		/// <summary> Snap the datetime to the closest date or time with specified list view snapping</summary>
		private DateTime SnapInList(DateTime date)
		{
			// Uses the list view's snap unit, and only while the list view is current.
			if(calendar.CurrentView != CalendarView.List)
				return date;

            TimeUnit snapUnit = calendar.ListViewSettings.SnapUnit;

			return Snap(date, snapUnit);
		}

		/// <summary> Snap the datetime to the closest date or time with specified schedule view snapping</summary>
		private DateTime SnapInSchedule(DateTime date)
		{
			TimetableSettings ts = calendar.TimetableSettings;

			if(ts.EnableSnapping != State.Enabled)
				return date;
			
			// Rounds the time of day to the nearest multiple of SnapInterval, so with 30 minutes,
			// 10:20 becomes 10:30. Ties round up. SnapInterval must be nonzero for the modulo.
			TimeSpan subd = date.TimeOfDay;
			long rem = subd.Ticks;
			long del = ts.SnapInterval.Ticks;
			long mod = rem % del;
			if (mod < del - mod)
				date -= new TimeSpan(mod);
			else
				date += new TimeSpan(del - mod);

			return date;
		}

		#endregion

		#region ITool Members

		public void Update(ToolInfo info)
		{
			// Nothing is done without an action, with any locked item, or with an empty set.
			if (action == ItemToolAction.None)
				return;

			if (locked)
				return;

			if (items.Length == 0)
				return;

			// MinItemLength is read as minutes and enforced as the shortest range each item may
			// get.
			TimeSpan minMinuteSpan = TimeSpans.FromMinutes(calendar.MinItemLength);

			// The first call only fixes the anchor date, the all-day flag and the references under
			// the pointer; items are not touched.
			if (date == DateTime.MinValue)
			{
				bool disableListSnap = false;
				if (calendar.CurrentView == CalendarView.List)
					disableListSnap = calendar.ListViewSettings.EnableSnapping == State.Disabled;

				// List view with snapping and a snapping timetable outside the all-day area use
				// the exact pointer time. Otherwise the date of the cell under the pointer is
				// used.
				if (calendar.CurrentView == CalendarView.List &&
					!disableListSnap)
				{
					date = info.ExactDate;
				}
				else if (calendar.CurrentView == CalendarView.Timetable &&
					calendar.TimetableSettings.EnableSnapping == State.Enabled &&
					!info.AllDay)
				{	
					date = SnapInSchedule(info.ExactDate);		
				}
				else
				{	
					date = info.Date;
				}

				allDay = info.AllDay;
                contact = info.Contact;
                resource = info.Resource;
                location = info.Location;
                task = info.Task;

				return;
			}

			// The old references are kept so a move into another row or column counts as a change
			// even when the time stays the same.
			Contact oldContact = contact;
			Resource oldResource = resource;
            Location oldLocation = location;
            Task oldTask = task;
			if (canChangeReference)
			{
				contact = info.Contact;
				resource = info.Resource;
				location = info.Location;
				task = info.Task;
			}

			DateTime newDate = info.Date;
			bool disableListSnap2 = false; 
			if (calendar.CurrentView == CalendarView.List)
				disableListSnap2 = calendar.ListViewSettings.EnableSnapping == State.Disabled;
			if (calendar.CurrentView == CalendarView.List && 
                !disableListSnap2)
			{
                newDate = info.ExactDate;
			}

			bool freeList = false;
			if (calendar.CurrentView == CalendarView.List)
				freeList = calendar.ListViewSettings.FreeDrag == State.Enabled;

			bool listLaneChanged = false;

			// Free dragging in list view moves every item to the pointer's lane and raises their
			// priority.
			if (calendar.CurrentView == CalendarView.List && freeList)
			{
				if (action == ItemToolAction.Move || action == ItemToolAction.MoveOnly)
					foreach(Item item in this.items)
					{
						ItemAttachedData lsInfo = calendar.GetItemData(item);
						if (lsInfo.ListLane != info.ListLane)
						{
							lsInfo.ListLane = info.ListLane;
							listLaneChanged = true;
						}
					}

				calendar.ForceTopPriority(items);
			}

			// Resizes snap the pointer itself. Moves snap the pointer and then shift by how far
			// the first item's resulting start lies from a boundary. Example: with a 15-minute
			// interval, an anchor of 9:00, a start of 9:05 and a pointer at 9:31, newDate becomes
			// 9:25, so the item starts at 9:30.
			if (calendar.CurrentView == CalendarView.Timetable && 
				calendar.TimetableSettings.EnableSnapping == State.Enabled &&
				!info.AllDay)
			{
				if (action == ItemToolAction.ResizeStart || action == ItemToolAction.ResizeEnd)
				{
					newDate = SnapInSchedule(info.ExactDate);
				}
				else
				{
					DateTime momentum = SnapInSchedule(info.ExactDate);
					DateTime nonSnappedStart = items[0].StartTime + (momentum - this.date);
					DateTime snappedStart = SnapInSchedule(nonSnappedStart);
					newDate = momentum;
					newDate += snappedStart - nonSnappedStart;													
				}
			}
			
			// The list view follows the same pattern with its own unit snapping.
			if (calendar.CurrentView == CalendarView.List && 
				calendar.ListViewSettings.EnableSnapping == State.Enabled)
			{
				if (action == ItemToolAction.ResizeStart || action == ItemToolAction.ResizeEnd)
				{
 					newDate = SnapInList(newDate);
				}
				else
				{
					DateTime nonSnappedStart = items[0].StartTime + (newDate - this.date);
					DateTime snappedStart = SnapInList(nonSnappedStart);
					newDate += snappedStart - nonSnappedStart;													
				}
			}

			// The resource view adds the configured cell offset, converted from the bottom
			// timeline's unit.
			if (calendar.CurrentView == CalendarView.ResourceView)
			{
				TimeSpan offset = ResourceViewHelper.GetTimeSpan(calendar.ResourceViewSettings.BottomTimelineSettings.Unit, calendar.ResourceViewSettings.CellOffset);

				// With a count of 1, times snap to unit boundaries. Larger counts snap relative to
				// the first item's own start or end, so moves keep whole multiples of the interval
				// from its current position.
				if (calendar.ResourceViewSettings.SnapUnitCount == 1)
				{
					if (action == ItemToolAction.ResizeStart || action == ItemToolAction.ResizeEnd)
					{
						newDate = Snap(newDate);
					}
					else
					{
						DateTime nonSnappedStart = items[0].StartTime + (newDate - this.date);
						DateTime snappedStart = Snap(nonSnappedStart);
						newDate += snappedStart - nonSnappedStart;													
					}
					newDate += offset;	
				}
				else
				{
					newDate += offset;

					if (action == ItemToolAction.ResizeStart)
						newDate = SnapAbsolute(newDate, items[0].StartTime);
					else if (action == ItemToolAction.ResizeEnd)
						newDate = SnapAbsolute(newDate, items[0].EndTime);
					else
					{
						DateTime nonSnappedStart = items[0].StartTime + (newDate - this.date);
						DateTime snappedStart = SnapAbsolute(nonSnappedStart, items[0].StartTime);
						newDate += snappedStart - nonSnappedStart;													
					}
				}
			}

				
			// The shift since the last applied anchor. It is zero when the pointer stays in the
			// same snapped slot.
			TimeSpan change = newDate - this.date;

			bool referenceChanged = false;
			if (canChangeReference)
			{
				if (contact != oldContact ||
					resource != oldResource ||
					location != oldLocation ||
					task != oldTask)
					referenceChanged = true;
			}

			bool allDayChanged = false;
            if (this.allDay != info.AllDay)
                allDayChanged = true;

			// resPart is the new duration of the active item. It is later applied to each item
			// from its own fixed edge.
			TimeSpan resPart = TimeSpan.Zero;
			if (action == ItemToolAction.ResizeEnd)
			{
				DateTime d1 = active.StartTime;
				DateTime d2 = active.EndTime;					
				TimeSpan minSpan = minLength;
				// In the all-day area the end extends one day past the pointer's day. Otherwise it
				// extends minLength past the pointer.
				if (info.AllDay)
					minSpan = TimeSpans.Day;
				d2 = newDate + minSpan;
				// An end that would not come after the start collapses onto the start, or onto
				// start plus one day for all-day events.
				if (d2 <= d1)
				{
					d2 = d1;

					if (active.AllDayEvent)
						d2 = d2 + TimeSpans.Day;
				}
				resPart = d2 - this.active.StartTime;
			}
			else if (action == ItemToolAction.ResizeStart)
			{
				// The start follows the pointer but is clamped so it cannot pass the end.
				DateTime d1 = active.StartTime;
				DateTime d2 = active.EndTime;					
				d1 = newDate;
				if (d1 >= d2)
				{
					d1 = d2;
					if (active.AllDayEvent)
						d1 = d1 - TimeSpans.Day;
				}
				resPart = this.active.EndTime - d1;
			}

			// Items are recomputed only when time, references, the all-day area or the list lane
			// changed.
			if (change.Ticks != 0 ||
				referenceChanged ||
                allDayChanged ||
				listLaneChanged)
			{
				Hashtable newStarts = new Hashtable();
				Hashtable newEnds = new Hashtable();

				bool allowDrag = false;
				bool disabledZoneCheck = true;

				foreach(Item item in this.items)
				{
					DateTime newStart = item.StartTime;
					DateTime newEnd = item.EndTime;

					switch(action)
					{
						case ItemToolAction.Move:
						case ItemToolAction.MoveOnly:
							// Crossing between the all-day area and the timed area places every
							// item at newDate. Items get minLength when dropped into timed slots
							// and one day when dropped into the all-day area.
							if (this.allDay && !info.AllDay)
							{
								newStart = newDate;
								newEnd = newDate + minLength;
								if (item.AllDayEvent)
									item.AllDayEvent = false;
							}
							else if (!this.allDay && info.AllDay)
							{
								newStart = newDate;
								newEnd = newDate + TimeSpans.Day;
								if (!item.AllDayEvent)
									item.AllDayEvent = true;
							}
							else
							{
								newStart += change;
								newEnd += change;
							}
							break;
						case ItemToolAction.ResizeStart:
							newStart = item.EndTime - resPart;
							break;
						// An end that no longer falls on midnight makes the item a timed event.
						case ItemToolAction.ResizeEnd:
							newEnd = item.StartTime + resPart;
							if ((newEnd.Hour != 0 || 
								newEnd.Minute != 0) && 
								item.AllDayEvent)
							{
								item.AllDayEvent = false;
							}
							break;
					}

					// Ranges shorter than MinItemLength minutes are stretched from the start.
					if (newEnd - newStart < minMinuteSpan)
						newEnd = newStart + minMinuteSpan;

					// Despite its name, allowDrag records that some item would land in a dead
					// zone. It then forces noModify.
					if (!allowDrag)
					{
						DateTime end = ItemChecker.GetEndDate(item.AllDayEvent, newStart, newEnd);
						if (calendar.IsZoneDead(newStart, end))
							allowDrag = true;
					}

					int oldListLane = calendar.GetItemData(item).ListLane;

					// Later assignments win, so a resource beats a task, a task beats a location,
					// and a location beats a contact.
					Resource r = null;
					if (this.contact != null)
						r = info.Contact;
					if (this.location != null)
						r = info.Location;
					if (this.task != null)
						r = task;
					if (this.resource != null)
						r = this.resource;

					Item itemCopy = item;
					bool goodConfirm = true;

					// The calendar may adjust newStart and newEnd through ref parameters. A
					// refusal blocks the step but still records the values it returned.
					if (!calendar.ConfirmItemModify(itemCopy, ref newStart, ref newEnd, ref oldListLane,
						r, action == ItemToolAction.ResizeStart, action == ItemToolAction.ResizeEnd))
					{
						goodConfirm = false;
					}
					else 
					{
						wasModified = true;
					}

					// Cancel or Complete may have run during the confirm call. The tool then stops
					// without applying anything.
					if (done)
						return;

					if (!goodConfirm)
						disabledZoneCheck = false;

					newStarts[item] = newStart;
					newEnds[item] = newEnd;
				}

				// Recomputed on every changing step, so one blocked position does not block the
				// whole drag.
				noModify = false;
				if (allowDrag || !disabledZoneCheck)
					noModify = true;

				// Changes are applied unless blocked, or always when the calendar allows dragging
				// over disabled areas.
				if (!noModify || calendar.DragItemsOnDisabledAreas)
				{
					foreach(Item item in this.items)
					{
						item.StartTime = (DateTime)newStarts[item];
						item.EndTime = (DateTime)newEnds[item];
						if (canChangeReference)
						{
							if (contact != null)
							{
								// Each reference kind is replaced only when the drag targets one.
								// A collection is cleared and then refilled only if the pointer
								// still has a reference of that kind.
								item.Contacts.Clear();
								Contact c = this.contact;
								if (info.Contact != null)
									item.Contacts.Add(c);
							}
							if (resource != null)
							{
								item.Resources.Clear();
								Resource r = this.resource;
								if (info.Resource != null)
									item.Resources.Add(r);
							}
							if (location != null)
							{
								Location l = this.location;
								if (info.Location != null)
									item.Location = l;
							}
							if (task != null)
							{
								Task t = this.task;
								if (info.Task != null)
									item.Task = t;
							}
						}
					}

					calendar.Invalidate();
					changed = true;
					// The anchor advances only after applying. A blocked step keeps the old
					// anchor, so the next change is measured from the last valid position.
					this.date = newDate;
                    this.allDay = info.AllDay;
				}

				// A lane reassignment is redrawn even when the time change was blocked.
				if (listLaneChanged)
					calendar.Invalidate();
			}
		}

		public void Cancel()
		{
			// Set first so that an Update still inside a confirm call stops.
			done = true;

			if (action == ItemToolAction.None)
				return;

			// Items flagged for deletion are removed from the hidden items, the schedule and the
			// selection instead of being restored.
			if (deleteOnCancel)
			{
				foreach(Item item in this.items)
				{
					if(calendar.Schedule.HiddenItems.Contains(item))
						calendar.Schedule.HiddenItems.Remove(item);

					if(calendar.Schedule.Items.Contains(item))
						calendar.Schedule.Items.Remove(item);
				}

				foreach(Item item in this.items)
				{
					if (calendar.ItemSelection.Contains(item))
						calendar.ItemSelection.Remove(item);
				}
			}
			else
			{
				// Restores every snapshot: times, references when they were tracked, and attached
				// data such as the list lane.
				foreach(Item item in this.items)
				{
					item.StartTime = (DateTime)initialStarts[item];
					item.EndTime = (DateTime)initialEnds[item];
					if (canChangeReference)
					{
						item.Contacts.Clear();
						ContactCollection oldContacts = initialContacts[item] as ContactCollection;
						foreach(Contact c in oldContacts)
							item.Contacts.Add(c);
						item.Resources.Clear();
						ResourceCollection oldResources = initialResources[item] as ResourceCollection;
						foreach(Resource r in oldResources)
							item.Resources.Add(r);
						item.Location = initialLocations[item] as Location;
						item.Task = initialTasks[item] as Task;
					}
                    
					calendar.GetItemData(item).InitializeFrom(initialData[item] as ItemAttachedData);
					// Items that started as plain occurrences have the recurrence exception the
					// drag produced removed, so they follow the recurrence again.
					if ((RecurrenceState)initialRecurrenceState[item] == RecurrenceState.Occurrence)
						item.Recurrence.RemoveException(item);
				}
			}

			// Listeners that saw a confirmed change are told it was undone.
			if (wasModified)
			{
				foreach(Item item in this.items)
				{
					Item modified = item;
					calendar.RaiseItemModificationCanceled(modified);
				}
			}

			calendar.Invalidate();
		}        

		public void Complete(Point mouse)
		{
			// Marked done before anything else, so Cancel or events raised from here cannot
			// re-enter Update.
			this.done = true;
			
			// A blocked final position rolls back the whole drag.
			if (noModify)
			{
				Cancel();
				return;
			}

			// Removing items from the hidden items makes them visible. They are also taken out of
			// the selection.
			if (deleteOnComplete)
			{
				foreach(Item item in this.items)
				{
					calendar.Schedule.HiddenItems.Remove(item);
				}

				foreach(Item item in this.items)
				{
					calendar.ItemSelection.Remove(item);
				}
			}

			// A press that moved at most 4 pixels (horizontal plus vertical distance) and changed
			// nothing counts as a click. On a move or no-op action it can start in-place editing.
			if (!changed &&
				Math.Abs(initialMouse.X - mouse.X) +
				Math.Abs(initialMouse.Y - mouse.Y) <= 4)
			{
				if ((action == ItemToolAction.Move ||
					action == ItemToolAction.None) &&
					calendar.AllowInplaceEdit)
				{
					calendar.StartDelayedInplaceEdit(mouse);
				}
			}
			
			if (wasModified)
			{
                foreach (Item item in this.items)
                {
				    DateTime oldStart = (DateTime)initialStarts[item];
				    DateTime oldEnd = (DateTime)initialEnds[item];
				    // Collects the item's original references so listeners know which rows or
				    // columns it left.
				    ResourceCollection involved = new ResourceCollection();
				    if (canChangeReference)
				    {
					    ContactCollection initialCons = initialContacts[item] as ContactCollection;
					    foreach(Contact c in initialCons)
						    involved.Add(c);
					    ResourceCollection initialRes = initialResources[item] as ResourceCollection;
					    foreach(Resource r in initialRes)
						    involved.Add(r);
					    if (initialLocations[item] is Location)
						    involved.Add(initialLocations[item] as Location);
					    if (initialTasks[item] is Task)
						    involved.Add(initialTasks[item] as Task);
				    }

				    calendar.FixateLanePositions();
				    Item itemCopy = item;
				    calendar.RaiseItemModified(itemCopy, oldStart, oldEnd, involved, 
					    action == ItemToolAction.ResizeStart, action == ItemToolAction.ResizeEnd);

                    // The lane from the cloned snapshot is compared with the live one to decide
                    // whether the lane-changed event is raised.
                    int oldListLane = ((ItemAttachedData)initialData[item]).ListLane;
                    int newListLane = calendar.GetItemData(item).ListLane;

                    if (oldListLane!=newListLane)
                        calendar.RaiseItemListLaneChanged(item);

					if (fireCreateOnComplete)
						calendar.RaiseItemCreated(itemCopy);

					calendar.OnItemStructureChanged();
				}

				// Only the active item enters editing, and only after a confirmed change.
				if (calendar.StartEditAfterModify)
					calendar.StartInplaceEdit(active);
			}			
		}

		/// <summary>
		/// Draws nothing itself. Items are redrawn through calendar invalidation.
		/// </summary>
		public void Draw(GraphicsEx graphics)
		{
		}

		public bool RequiresRedraw
		{
			get{ return false; }
		}

		public ItemToolAction Action
		{
			get{ return action; }
		}

		#endregion
	}
}
