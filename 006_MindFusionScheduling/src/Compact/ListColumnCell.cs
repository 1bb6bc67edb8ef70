using System; 
using System.Drawing; 
using System.Collections; 
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	/// <summary>
	/// Represents a timescale cell in timescaled list view.
	/// </summary>
	/// <exclude />
	internal class ListColumnCell : Cell
	{	
		/// <summary>
		/// Constructs new visual representation. 
		/// </summary>
		/// <param name="calendar">The object cell belongs to.</param>
		/// <param name="parent">The object that new cell is part of.</param>
		/// <param name="bounds">The bounding rectangle of new cell.</param>
		/// <param name="date">Start date of the cell time span.</param> 
		/// <param name="reference">The resource cell refers to.</param>
		/// <param name="index">The index of the cell in <see cref="Calendar.TimeScale"/> collection.</param>
		/// <param name="type">The time unit for which the new instance represents cells.</param>
		public ListColumnCell(Calendar calendar, ICell parent, Rectangle bounds, DateTime date, Resource reference, int index, TimeUnit type)
			: base(calendar, parent)
		{
			// The date is truncated to midnight for day and longer units, so their child cells
			// start on a day boundary; hour, minute and second cells start at the time passed in.
			_type = type;
			_date = type < TimeUnit.Day ? date : date.Date;
			_reference = reference;
			_index = index;
			
			// Zero means no selection filtering in IsVisible; Rebuild runs before Bounds is set so
			// the children exist when bounds are laid out.
			_drawPass = 0;
			Rebuild();

			this.Bounds = bounds;
		}

		/// <summary>
		/// Paints the resource cells.
		/// </summary>
		/// <param name="context">Indicates where to draw.</param>
		public override void Draw(DrawContext context)
		{
			ListViewSettings settings = Calendar.ListViewSettings;

			Rectangle boundsClient = ClientBounds;

			Style headerStyle = settings.GroupHeaderStyle;

			Painter painter = new Painter(context.Target, Calendar.ImageList, 
				Calendar.ColorKey);

			// draw resource header
			if(_headerBounds.Width > 0 && _headerBounds.Height> 0)
			{
				painter.FillHeaderBackground( _headerBounds, headerStyle );
				painter.DrawHeaderBorder( _headerBounds, headerStyle );

				if(_reference != null)
					painter.DrawHeaderText( Calendar.GetResourceName(_reference), _headerBounds, headerStyle );
			}

			// Children are drawn in two passes: pass 1 draws unselected cells and pass 2 selected
			// ones, so selected cells are painted on top of their neighbours.
			for(int i = 1; i <= 2; i++)
			{
				_drawPass = i;
				base.Draw(context);
			}

			// Reset so later IsVisible calls from hit testing or layout see every child, not just
			// one selection group.
			_drawPass = 0;

			SortedList items = Calendar.GetAllItems(GetFirstVisibleDate(), 
				GetLastVisibleDate(), _reference, new ItemTimeComparer());
			ItemPainter ip = new ItemPainter(context.Target, Calendar, items, 
				painter, settings.ItemOrientation, _type );

			int numCells = 0;
			int firstIndex = 0;
			if( settings.IsVertical )
			{
				firstIndex = ScrollPosition.Y;
				numCells = VisibleRowCount;
			}
			else
			{
				firstIndex = ScrollPosition.X;
				numCells = VisibleColumnCount;
			}

			// When items run along the same axis as the cells, all visible cell rectangles go to
			// one Process call so an item can span several cells; otherwise each cell is processed
			// on its own.
			if( settings.Orientation == settings.ItemOrientation )
			{
				ArrayList timeUnitsBounds = new ArrayList();
				// Assumes the scroll position plus the visible count stays within the child list;
				// an index past the end throws.
				for(int i=firstIndex; i<=firstIndex + numCells - 1; i++)
				{
					// ContentsBounds is relative to the cell, so it is offset by the cell location
					// to get coordinates in this cell's space.
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds );
				}
				
				DateTime firstDate;
				DateTime lastDate;
				if( _cells.Count > 0 )
				{
					// The date range comes from the first visible cell only, while the bounds list
					// covers all visible cells.
					firstDate = _cells[firstIndex].GetFirstVisibleDate();
					lastDate = _cells[firstIndex].GetLastVisibleDate();
				}
				else
				{
					firstDate = GetFirstVisibleDate();
					lastDate = GetLastVisibleDate();
				}
				ip.Process( timeUnitsBounds, firstDate, lastDate, _reference );
			}
			else
			{
				for(int i=firstIndex; i<=firstIndex + numCells - 1; i++)
				{
					ArrayList timeUnitsBounds = new ArrayList();
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds ); 
					
					DateTime firstDate = firstDate = _cells[i].GetFirstVisibleDate();
					DateTime lastDate = lastDate = _cells[i].GetLastVisibleDate();
					ip.Process( timeUnitsBounds, firstDate, lastDate, _reference );
				}
			}
		}

		/// <summary>
		/// Ascertains whether a specified cell is visible in the control.
		/// </summary>
		/// <param name="child">The cell being checked.</param>
		/// <returns>True if the specified cell is visible, false otherwise.</returns>
		public override bool IsVisible(ICell child)
		{
			// A child whose span ends at or before the first visible date, or starts at or after
			// the last, is skipped; the comparisons treat spans as half-open.
			if( child.GetLastDate() <= GetFirstVisibleDate() )
				return false;

			if( child.GetFirstDate() >= GetLastVisibleDate() )
				return false;

			// Pass 1 admits only children with no selected time, pass 2 only children with some;
			// any other pass value admits all.
			switch(_drawPass)
			{
				case 1:
					return !Calendar.Selection.ContainsAny( child.GetFirstDate(),
						child.GetLastDate() );
				case 2:
					return Calendar.Selection.ContainsAny( child.GetFirstDate(),
						child.GetLastDate() );
				default:
					return true;
			}
		}
		
		/// <summary>
		/// Initializes the DrawContext for drawing the specified child.
		/// </summary>
		/// <param name="child">The cell being drawn.</param>
		/// <param name="context">The base DrawContext.</param>
		/// <returns>The initialized DrawContext.</returns>
		protected override DrawContext BuildContext(ICell child, DrawContext context)
		{
			DateTime date = child.GetFirstDate();
			ListViewSettings settings = Calendar.ListViewSettings;

			// Odd week numbers get OddWeeksBrush and even week numbers get EvenWeeksBrush.
			if( settings.OddWeeksBrush != null )
			{
				int week = Calendar.GetWeekOfYear(date);
				if( week % 2 == 1 )
					return new DrawContext(context.Target, (Style)null, settings.OddWeeksBrush);
			}

			if( settings.EvenWeeksBrush != null )
			{
				int week = Calendar.GetWeekOfYear(date);
				if( week % 2 == 0 )
					return new DrawContext(context.Target, (Style)null, settings.EvenWeeksBrush);
			}

			return base.BuildContext(child, context);
		}

		/// <summary>
		/// Changes the member of the specified HitTestInfo, if the test cell lies 
		/// within the boundaries of our drawing logic.
		/// </summary>
		/// <param name="point">The hit test target.</param>
		/// <param name="info">HitTestInfo to write the information to.</param>
		public override void HitTest(Point point, HitTestInfo info)
		{
			ListViewSettings settings = Calendar.ListViewSettings;

			int firstIndex = 0;
			if( settings.IsVertical )
			{
				firstIndex = ScrollPosition.Y;
			}
			else
			{
				firstIndex = ScrollPosition.X;
			}

			// Items are tested before the lane and child cells so an item hit can fill info first;
			// the base call is skipped when info asks to stop.
			if( info.TestItems )
			{
				SortedList items = Calendar.GetAllItems( GetFirstVisibleDate(), 
					GetLastVisibleDate(), _reference, new ItemTimeComparer() );
				ItemTester tester = new ItemTester( Calendar, items, 
					settings.ItemOrientation, point, info, _type );
				
				if( settings.Orientation == settings.ItemOrientation )
				{
					ArrayList timeUnitsBounds = new ArrayList();
					// Hit testing, item collection and item bounds use RealVisibleCells, while
					// Draw uses the visible row or column count.
					for(int i = firstIndex;i<=firstIndex+settings.RealVisibleCells-1;i++)
					{
						Rectangle bounds = _cells[i].ContentsBounds;
						Point location = _cells[i].Bounds.Location;
						bounds.Offset(location.X, location.Y);
						timeUnitsBounds.Add( bounds );
					}

					DateTime firstDate;
					DateTime lastDate;
					if( _cells.Count > 0 )
					{
						firstDate = _cells[firstIndex].GetFirstVisibleDate();
						lastDate = _cells[firstIndex].GetLastVisibleDate();
					}
					else
					{
						firstDate = GetFirstVisibleDate();
						lastDate = GetLastVisibleDate();
					}
					tester.Process( timeUnitsBounds, firstDate, lastDate, _reference );
				}
				else
				{
					for(int i = firstIndex; i <= firstIndex + settings.RealVisibleCells - 1;i++)
					{
						ArrayList timeUnitsBounds = new ArrayList();
						Rectangle bounds = _cells[i].ContentsBounds;
						Point location = _cells[i].Bounds.Location;
						bounds.Offset(location.X, location.Y);
						timeUnitsBounds.Add( bounds ); 

						DateTime firstDate = firstDate = _cells[i].GetFirstVisibleDate();
						DateTime lastDate = lastDate = _cells[i].GetLastVisibleDate();
						tester.Process( timeUnitsBounds, firstDate, lastDate, _reference );
					}
				}
			} 

			if( ClientBounds.Contains( point.X, point.Y) )
			{
				Calendar.SetResourceToHitTestInfo( info, _reference );

				ItemSettings is_ = Calendar.ItemSettings;
				// Lanes are measured from the first visible cell's contents, shrunk by the item
				// padding. Example: Size 16 and Spacing 4 give 20-pixel lanes, so a point 45
				// pixels in falls in lane 2 plus ItemScroll.
				Rectangle cellsBounds = _cells[firstIndex].ContentsBounds;
				cellsBounds.Inflate(-is_.Padding, -is_.Padding);
				int laneSize = is_.Size + is_.Spacing;
				int itemScroll = Calendar.ItemScroll;

				if( settings.IsVertical )
				{
					// In right-to-left layout the lanes count from the right edge.
					if( Calendar.IsRightToLeft )
						info.ListLane = (cellsBounds.Right - point.X) / laneSize + itemScroll;
					else
						info.ListLane = (point.X - cellsBounds.Left) / laneSize + itemScroll;
				}
				else
				{
					info.ListLane = (point.Y - cellsBounds.Top) / laneSize + itemScroll;
				}
			}
			
			if( !info.ShouldStop )
				base.HitTest(point, info);
		}

		/// <summary>
		/// Fills a collection with the visible items according to a specified 
		/// point.
		/// </summary>
		/// <param name="result">Collection to fill.</param>
		public override void GetVisibleItems(ItemCollection result)
		{
			ListViewSettings settings = Calendar.ListViewSettings;
			SortedList items = Calendar.GetAllItems( GetFirstVisibleDate(), 
				GetLastVisibleDate(), _reference, new ItemTimeComparer() );
			ItemCollector ic = new ItemCollector( Calendar, items, 
				settings.ItemOrientation, result, _type );
			
			int firstIndex = 0;
			if( settings.IsVertical )
			{
				firstIndex = ScrollPosition.Y;
			}
			else
			{
				firstIndex = ScrollPosition.X;
			}

			if( settings.Orientation == settings.ItemOrientation )
			{
				ArrayList timeUnitsBounds = new ArrayList();
				for(int i = firstIndex; i <= firstIndex + settings.RealVisibleCells - 1; i++)
				{
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds );
				}

				DateTime firstDate;
				DateTime lastDate;
				if( _cells.Count > 0 )
				{
					firstDate = _cells[firstIndex].GetFirstVisibleDate();
					lastDate = _cells[firstIndex].GetLastVisibleDate();
				}
				else
				{
					firstDate = GetFirstVisibleDate();
					lastDate = GetLastVisibleDate();
				}
				ic.Process( timeUnitsBounds, firstDate, lastDate, _reference );
			}
			else
			{
				for(int i = firstIndex; i <= firstIndex + settings.RealVisibleCells - 1; i++)
				{
					ArrayList timeUnitsBounds = new ArrayList();
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds ); 

					DateTime firstDate = firstDate = _cells[i].GetFirstVisibleDate();
					DateTime lastDate = lastDate = _cells[i].GetLastVisibleDate();
					ic.Process( timeUnitsBounds, firstDate, lastDate, _reference );
				}
			}

			base.GetVisibleItems(result);
		}
		
		/// <summary>
		/// Returns the bounding rectangle of the specified item.
		/// </summary>
		/// <param name="item">The item that is visualized by the rectangle.</param>
		/// <returns>Rectangle, describing the item. If the item is not visualized, empty rectangle is returned.</returns>
		public override Rectangle GetItemRectangle(Item item)
		{
			ListViewSettings settings = Calendar.ListViewSettings;
			SortedList items = Calendar.GetAllItems( GetFirstVisibleDate(), 
				GetLastVisibleDate(), _reference, new ItemTimeComparer() );
			ItemBoundsRetriever ibr = new ItemBoundsRetriever( Calendar, items, 
				settings.ItemOrientation, item, _type );

			int firstIndex = 0;
			if( settings.IsVertical )
			{
				firstIndex = ScrollPosition.Y;
			}
			else
			{
				firstIndex = ScrollPosition.X;
			}

			if( settings.Orientation == settings.ItemOrientation )
			{
				ArrayList timeUnitsBounds = new ArrayList();
				for( int i = firstIndex; i <= firstIndex + settings.RealVisibleCells - 1; i++ )
				{
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds );
				}

				DateTime firstDate = GetFirstVisibleDate();
				DateTime lastDate = GetLastVisibleDate();
				if( _cells.Count > 0 )
				{
					firstDate = _cells[firstIndex].GetFirstVisibleDate();
					lastDate = _cells[firstIndex].GetLastVisibleDate();
				}
				ibr.Process( timeUnitsBounds, firstDate, lastDate, _reference );
			}
			else
			{
				for( int i = firstIndex; i <= firstIndex + settings.RealVisibleCells - 1; i++ )
				{
					ArrayList timeUnitsBounds = new ArrayList();
					Rectangle bounds = _cells[i].ContentsBounds;
					Point location = _cells[i].Bounds.Location;
					bounds.Offset(location.X, location.Y);
					timeUnitsBounds.Add( bounds ); 

					DateTime firstDate = firstDate = _cells[i].GetFirstVisibleDate();
					DateTime lastDate = lastDate = _cells[i].GetLastVisibleDate();
					ibr.Process( timeUnitsBounds, firstDate, lastDate, _reference );
				}
			}

			// Bounds found in local coordinates are converted to global ones; otherwise the base
			// class answers.
			if( ibr.Found )
				return Cell.ToGlobal(this, ibr.Bounds);
			else
				return base.GetItemRectangle( item );
		}

		/// <summary>
		/// Accepts a visitor object.
		/// </summary>
		/// <param name="visitor">A visitor object implementing the ICellVisitor interface.</param>
		public override void Accept(ICellVisitor visitor)
		{
			visitor.VisitListColumnCell( this );
		}
	
		/// <summary>
		/// Updates the bounding rectangles of the children cells.
		/// </summary>
		public override void UpdateBounds()
		{
			Rectangle boundsClient = ClientBounds;
			ListViewSettings settings = Calendar.ListViewSettings;

			// Only a fully zero size counts as collapsed; both rectangles are cleared and the
			// children are not laid out.
			if( boundsClient.Width == 0 && boundsClient.Height == 0)
			{
				_headerBounds = Rectangle.Empty;
				_contentsBounds = Rectangle.Empty;
				return;
			}

			Style headerStyle = settings.GroupHeaderStyle;

			// calc headerBounds
			_headerBounds = Rectangle.Empty;
			int headerHeight = settings.GroupHeaderSize;
			// A GroupHeaderSize of zero means the header size comes from the header font height
			// plus 4 pixels. With no font it stays zero and no header is shown.
			if(headerHeight == 0)
			{
				Font font = headerStyle.HeaderFont;
				if(font != null)
				{
					GraphicsEx gfxEx = new GraphicsEx( Calendar.CreateGraphics() );
					headerHeight = gfxEx.GetFontHeight(font) + 4;
					gfxEx.Dispose();
				}
			}

			if(headerHeight > 0 && settings.ShowGroupHeader == State.Enabled)
			{
				if( settings.IsVertical )
				{
					// In vertical layout the header is a strip across the top, clamped to the
					// client width, and the contents move down below it.
					if(headerHeight > boundsClient.Width)
						headerHeight = boundsClient.Width;
					
					_headerBounds = new Rectangle(boundsClient.X, boundsClient.Y, 
						boundsClient.Width, headerHeight);
					
					boundsClient.Y += headerHeight;
					boundsClient.Height -= headerHeight;
					if(boundsClient.Height < 0)
						boundsClient.Height = 0;
				}
				else
				{
					if(headerHeight > boundsClient.Height)
						headerHeight = boundsClient.Height;
					
					// In right-to-left horizontal layout the header bounds stay empty and the
					// contents keep the full width.
					if( !Calendar.IsRightToLeft )
					{
						_headerBounds = new Rectangle(boundsClient.X, boundsClient.Y, 
							headerHeight, boundsClient.Height);
	 
						boundsClient.X += headerHeight;
						boundsClient.Width -= headerHeight;
					}
					
					if(boundsClient.Width < 0)
						boundsClient.Width = 0;
				}
			}

			if(boundsClient.Width > 0 && boundsClient.Height > 0)
				_contentsBounds = boundsClient;
			else
				_contentsBounds = Rectangle.Empty;

			UpdateChildren();
		}

		/// <summary>
		/// Updates the bounding rectangles of the child cells.
		/// </summary>
		/// <param name="fromScroll">True if there is no need to rebuild the child cells.</param>
		protected override void UpdateChildren(bool fromScroll)
		{		
			Rectangle rect = _contentsBounds;
			ListViewSettings settings = Calendar.ListViewSettings;
			float size=0;
			if( settings.IsVertical )
			{
				// Each visible child gets an equal share in float. Example: a height of 100 across
				// 3 rows gives 33.33 pixels, so rows start at 0, 33 and 67 after rounding.
				size = rect.Height / (float)VisibleRowCount ;
			}
			else
			{
				size = rect.Width / (float)VisibleColumnCount ;
			}

			for(int i = 0; i < _cells.Count; i++)
			{
				UnitCell cell = _cells[i] as UnitCell;
				
				int index = 0;
				if( settings.IsVertical )
				{
					// Cells before the scroll position get negative indices and are placed before
					// the contents start, so only the scrolled window lands inside.
					index = i - ScrollPosition.Y;
				}
				else
				{
					index = i - ScrollPosition.X;
				}
				
				Rectangle r = Rectangle.Empty;
				
				if( settings.IsVertical )
				{
					r.X = (int)Math.Round(rect.X + 0.0);
					r.Y = (int)Math.Round(rect.Y + index * size);
					
					r.Width = rect.Width + 1;
					// Each edge is rounded on its own, so neighbouring cells meet with no gaps
					// from rounding; the extra pixel makes borders overlap.
					r.Height = (int)Math.Round(rect.Y + ( index + 1 )  * size) - r.Y + 1;
				}
				else
				{
					r.X = (int)Math.Round(rect.X + index * size);
					r.Y = (int)Math.Round(rect.Y + 0.0);

					r.Width = (int)Math.Round(rect.X + ( index + 1 )  * size) - r.X + 1;
					r.Height = rect.Height + 1;
				}

				// CellSpacing is split across both sides. Example: spacing 3 moves the origin by 2
				// and shrinks the size by 3.
				int spacing = (int)Math.Ceiling(settings.CellSpacing / 2.0);
				r.X += spacing;
				r.Y += spacing;
				r.Width -= settings.CellSpacing;
				r.Height -= settings.CellSpacing;

				cell.Bounds = r;
			}
			
			base.UpdateChildren(fromScroll);
		}

		/// <summary>
		/// Collects the child cells.
		/// </summary>
		public override void Rebuild()
		{
			ListViewSettings settings = Calendar.ListViewSettings;
			_cells = new CellCollection();
			for ( int i = 0; i < settings.NumberOfCells; i++ )
			{
				DateTime d = _date;
				switch ( _type )
				{
					case TimeUnit.Second :
						d = _date + TimeSpan.FromSeconds( i );
						break;
					case TimeUnit.Minute :
						d = _date + TimeSpan.FromMinutes( i );
						break;
					case TimeUnit.Hour :
						d = _date + TimeSpan.FromHours( i );
						break;
					case TimeUnit.Day :
						// Days, weeks and smaller units step by a fixed span from the start date.
						d = _date + TimeSpans.FromDays( i );
						break;
					case TimeUnit.Week :
						d = _date + TimeSpans.FromDays( i * 7 );
						break;
					case TimeUnit.Month :
						int year = _date.Year;
						int month = _date.Month;
						d = _date;
						// Months are reached by adding each month's length in days. Example:
						// starting 31 January, one step adds 31 days and lands on 3 March.
						for ( int j = 0; j < i; j++ )
						{
							d += TimeSpans.FromDays(DateTime.DaysInMonth( year, month ));
							month++;
							if ( month > 12)
							{
								month = 1;
								year++;
							}
						}
						break;
					case TimeUnit.Year :
						// Year steps keep month and day; a 29 February start falls on 28 February
						// in a non-leap year.
						d = _date.AddYears( i ); 
						break;
				}
				_cells.Add(new UnitCell(Calendar, this, Rectangle.Empty, d, _reference, _type));
			}
			base.Rebuild();
		}

		/// <summary>
		/// Returns the start date of the visualized timespan.
		/// </summary>
		/// <returns>The start date of the visualized timespan.</returns>
		public override DateTime GetFirstDate()
		{
			return _date;
		}

		/// <summary>
		/// Returns the end date of the first child cell.
		/// </summary>
		/// <returns>The end date of the first child cell. If there are no cells, 
		/// the return value is defined by the base class.</returns>
		public override DateTime GetFirstEndDate()
		{
			if(_cells.Count == 0)
				return base.GetFirstEndDate();

			return _cells.First.GetLastDate();
		}

		/// <summary>
		/// Returns the start date of the last child cell.
		/// </summary>
		/// <returns>The start date of the last child cell. If there are no cells, 
		/// the return value is defined by the base class.</returns>
		public override DateTime GetLastStartDate()
		{
			if(_cells.Count == 0)
				return base.GetLastStartDate();

			return _cells.Last.GetFirstDate();
		}

		/// <summary>
		/// Returns the end date of the visualized timespan.
		/// </summary>
		/// <returns>The end date of the visualized timespan.</returns>
		public override DateTime GetLastDate()
		{
			// Unlike GetFirstEndDate, this has no empty check, so it fails when there are no
			// children.
			return _cells.Last.GetLastDate();
		}

		/// <summary>
		/// Returns the first visible date.
		/// </summary>
		/// <returns>The requested DateTime.</returns>
		public override DateTime GetFirstVisibleDate()
		{
			int visibleCell = 0;
			if( Calendar.ListViewSettings.IsVertical )
			{
				visibleCell = ScrollPosition.Y;
			}
			else
			{
				visibleCell = ScrollPosition.X;
			}

			return _cells[visibleCell].GetFirstDate();
		}

		/// <summary>
		/// Returns the last visible date.
		/// </summary>
		/// <returns>The requested DateTime.</returns>
		public override DateTime GetLastVisibleDate()
		{
			int visibleCell = 0;
			if( Calendar.ListViewSettings.IsVertical )
			{
				visibleCell = ScrollPosition.Y + VisibleRowCount - 1 ;
			}
			else
			{
				visibleCell = ScrollPosition.X + VisibleColumnCount - 1 ;
			}

			// The last visible index is clamped to the last child, so a partly filled final window
			// still reports a date.
			if( visibleCell >= _cells.Count )
				visibleCell = _cells.Count - 1;

			return _cells[visibleCell].GetLastDate();
		}

		/// <summary>
		/// Makes sure that the specified date is visible.
		/// </summary>
		/// <param name="date">The date to ensure.</param>
		/// <param name="param">The resource to ensure.</param>
		/// <param name="item">Reserved for future use.</param>
		/// <returns>True on success, otherwise false.</returns>
		public override bool EnsureVisible(DateTime date, Resource param, Item item)
		{
			ListViewSettings settings = Calendar.ListViewSettings;

			// Returns false with no scrolling when the date already lies in the visible half-open
			// range.
			if(GetFirstVisibleDate() <= date && date < GetLastVisibleDate())
				return false;

			for(int j=0; j<_cells.Count; j++)
			{
				ICell cell = _cells[j];

				if( (cell.GetFirstDate() <= date) && (date < cell.GetLastDate()) )
				{
					int visibleCell = 0;
					if( settings.IsVertical )
					{
						visibleCell = ScrollPosition.Y;
					}
					else
					{
						visibleCell = ScrollPosition.X;
					}

					// When the target lies after the current window it scrolls so the target
					// becomes the last visible cell; otherwise it becomes the first.
					if(visibleCell < j)
						visibleCell = j - settings.RealVisibleCells + 1;
					else
						visibleCell = j;

					if( settings.IsVertical )
					{
						this.ScrollPosition = new Point( ScrollPosition.X, visibleCell );
					}
					else
					{
						this.ScrollPosition = new Point( visibleCell, ScrollPosition.Y );
					}

					return true;
				}
			}

			return base.EnsureVisible(date, param, item);
		}

		/// <summary>
		/// Overrides number of visible rows/columns.
		/// </summary>
		/// <remarks>
		/// The <see cref="Calendar.ChangeView()"/> method needs to determine the 
		/// visible rows/columns before they are actually rendered. This method is essential
		/// part of this process. It's called by changing view methods to force scrolling
		/// calculations provide rigth visible rows/columns.
		/// </remarks>
		/// <param name="rows">Number of visible rows.</param>
		/// <param name="columns">Number of visible columns.</param>
		public override void OverrideVisibleRange(int rows, int columns)
		{
			base.OverrideVisibleRange (rows, columns);

			_visibleRows = rows;
			_visibleColumns = columns; 
		}


		/// <summary>
		/// Returns the header bounds.
		/// </summary>
		public override Rectangle HeaderBounds
		{
			get{ return _headerBounds; }
		}

		/// <summary>
		/// Returns the contents bounds.
		/// </summary>
		public override Rectangle ContentsBounds
		{
			get{ return _contentsBounds; }
		}

		/// <summary>
		/// Returns the child cells, one for each time unit.
		/// </summary>
		public override IList Children
		{
			get { return _cells; }
		}

		/// <summary>
		/// Returns the number of the rows in the control.
		/// </summary>
		public override int RowCount
		{
			get
			{
				if( Calendar.ListViewSettings.IsVertical )
					return Parent.RowCount;
				else
					return 1;
			}
		}

		/// <summary>
		/// Returns the number of the columns in the control.
		/// </summary>
		public override int ColumnCount
		{
			get
			{
				if( Calendar.ListViewSettings.IsHorizontal )
					return Parent.ColumnCount;
				else
					return 1;
			}
		}

		/// <summary>
		/// Returns the number of the visible rows in the control.
		/// </summary>
		public override int VisibleRowCount
		{
			get
			{
				if(Calendar.ListViewSettings.IsVertical)
					return Parent.VisibleRowCount;
				else
					return 1;
			}
		}

		/// <summary>
		/// Returns the number of the visible columns in the control.
		/// </summary>
		public override int VisibleColumnCount
		{
			get
			{
				if( Calendar.ListViewSettings.IsHorizontal )
					return Parent.VisibleColumnCount;
				else
					return 1;
			}
		}

		/// <summary>
		/// Returns the orientation of the control.
		/// </summary>
		public override Orientation Orientation
		{
			get { return Calendar.ListViewSettings.Orientation; }
		}

		/// <summary>
		/// Gets or sets specific cell in the control.
		/// </summary>
		/// <remarks>
		/// Setting of this property provides support for Scroll buttons.
		/// </remarks>
		public Point ScrollPosition
		{
			// The scroll position is stored on the parent, so all columns sharing that parent
			// scroll together.
			get { return Parent.ScrollPosition; }
			set { Parent.ScrollPosition = value; }
		}

		/// <summary>
		/// Returns the resource that is visualized by the cell.
		/// </summary>
		public Resource Reference 
		{
			get{return _reference;}
		}
		


		System.DateTime _date;
		int _visibleRows, _visibleColumns;
		TimeUnit _type;
		CellCollection _cells;
		int _index;
		Resource _reference;

		Rectangle _headerBounds;
		Rectangle _contentsBounds;

		int _drawPass;
	}

}
