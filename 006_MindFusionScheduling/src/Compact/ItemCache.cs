using System;
using System.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents a cache of an <see cref="Item"/>.
	/// </summary>
	internal sealed class ItemCache : IDisposable
	{
		/// <summary>
		/// Constructs a new instance of the <see cref="ItemCache"/>.
		/// </summary>
		public ItemCache()
		{
			_visuals = null;
			_bounds = null;
		}

		/// <summary>
		/// Releases the resources of this instance.
		/// </summary>
		public void Dispose()
		{
			InvalidateVisuals();
			InvalidateBounds();
		}

		/// <summary>
		/// Gets or sets the visual cache assigned to an <see cref="Item"/>.
		/// </summary>
		public Image Visuals
		{
			get{ return _visuals; }
			set
			{
				// The previous image is disposed when replaced, so this cache owns any image
				// assigned to it; a caller must not keep using an image after replacing it.
				InvalidateVisuals();
				_visuals = value;
			}
		}

		/// <summary>
		/// Determines if this <see cref="ItemCache"/> is valid or has to be 
		/// invalidated.
		/// </summary>
		/// <param name="bounds">Rectangle that new cache has to match.</param>
		/// <returns>True if the check passed, otherwise false.</returns>
		public bool IsVisualsValid(Rectangle bounds)
		{
			if( _visuals == null )
				return false;
            
			// A cached image is reused only at the exact size; a position change alone keeps it
			// valid.
			if( _visuals.Size != bounds.Size )
				return false;
				
			return true;
		}

		/// <summary>
		/// Invalidates the cached information.
		/// </summary>
		public void InvalidateVisuals()
		{
			if( _visuals != null )
			{
				_visuals.Dispose();
				_visuals = null;
			}
		}

		/// <summary>
		/// Returns the cached client rectangle of the <see cref="Item"/>.
		/// </summary>
		public Rectangle Bounds
		{
			// Reading Bounds before it is set or after invalidation unboxes null and throws; check
			// IsBoundsValid first.
			get{ return (Rectangle)_bounds; }
			set
			{
				InvalidateBounds();
				_bounds = value;
			}
		}

		/// <summary>
		/// Determines if the bounds cache is valid or has to be invalidated.
		/// </summary>
		/// <param name="bounds">Rectangle that new cache has to match.</param>
		/// <returns>True if the check passed, otherwise false.</returns>
		public bool IsBoundsValid(Rectangle bounds)
		{
			// The rectangle argument is not compared; any stored bounds count as valid.
			if( _bounds == null )
				return false;

			return true;
		}

		/// <summary>
		/// Invalidates the cached information.
		/// </summary>
		public void InvalidateBounds()
		{
			_bounds = null;
		}

		Image _visuals;
		/// <summary>
		/// Held as a boxed object so null can mean no bounds cached.
		/// </summary>
		object _bounds;
	}
}
