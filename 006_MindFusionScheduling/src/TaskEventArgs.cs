using System;

namespace MindFusion.Scheduling
{
	/// <summary>
	/// Provides data for events related to a task.
	/// </summary>
	public class TaskEventArgs : System.EventArgs
	{
		/// <summary>
		/// Internal so only library code raises task events; the task is stored as given, even if
		/// null.
		/// </summary>
		internal TaskEventArgs(Task task)
		{
			_task = task;
		}

		Task _task;

		/// <summary>
		/// Gets the task related with this Event.
		/// </summary>
		public Task Task
		{
			get { return _task; }
		}
	}
}
