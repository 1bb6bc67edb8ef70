namespace MindFusion.Scheduling.Reporting
{
	using System.Drawing.Drawing2D;

	/// <summary>
	/// Used internally to hold a pair of objects.
	/// </summary>
	internal class Pair
	{
		/// <summary>
		/// Creates a null pair.
		/// </summary>
		public Pair()
		{
			// Both parts are null until they are set; no type is enforced on either part.
			_first = null;
			_second = null;
		}

		/// <summary>
		/// Creates a pair from two objects.
		/// </summary>
		public Pair(object x, object y)
		{
			_first = x;
			_second = y;
		}

		/// <summary>
		/// A property for accessing the first object in a pair.
		/// </summary>
		public object First
		{
			get
			{
				return _first;
			}
			set
			{
				_first = value;
			}
		}

		/// <summary>
		/// A property for accessing the second object in a pair.
		/// </summary>
		public object Second
		{
			get
			{
				return _second;
			}
			set
			{
				_second = value;
			}
		}

		private object _first, _second;
	}
}
