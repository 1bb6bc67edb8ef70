/*
 * Lays out, paints and hit-tests one resource's row in a resource view. The row has a header
 * showing the resource name and a contents area of stacked lanes where that resource's items sit
 * along a timeline. UpdateBounds splits the client area into header and contents, and UpdateLanes
 * counts how many lanes the overlapping items need; Draw, HitTest, GetVisibleItems,
 * GetItemRectangle and GetItemLane rely on both having run. Each of those five rebuilds per-lane
 * rectangles and hands them, with the resource's items sorted by start time, to a visitor that
 * paints, tests, collects or locates items. Date limits come from the parent cell, and the
 * parent's vertical scroll position, counted in rows, decides how many of this row's rows are
 * hidden at the top.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Diagnostics;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact 
{
    /// <summary>
    /// Group header mode (settings.RealGroupRowHeader) puts the header in a strip to the left of
    /// the lanes; compact mode puts it in a LaneSize-high strip above the lanes and counts it as
    /// one extra row.
    /// </summary>
    internal class ResourceRowCell : Cell 
  {
    /// <summary>
    /// Rows start expanded; _laneCount stays 1 and both rectangles stay empty until UpdateLanes and
    /// UpdateBounds run. index is this row's position among the parent's children and is used for
    /// scroll accounting and as the index reported to custom drawing and hit testing.
    /// </summary>
    public ResourceRowCell(Calendar calendar, ICell parent, Rectangle bounds, Resource reference, int index)
      : base(calendar, parent)
    {
      _reference = reference;
      _index = index;
      _expanded = true;

      Bounds = bounds;
    }
    
    /// <summary>
    /// Paints the header, then the lane backgrounds and grid lines, then the items, then child
    /// cells through base.Draw. Rows hidden by scrolling shift the header and decide the first lane
    /// drawn.
    /// </summary>
    public override void Draw(DrawContext context)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      Rectangle bounds = this.ClientBounds;
      Style style = settings.Style;
            
      Painter painter = new Painter(
        context.Target, 
        this.Calendar.ImageList,
        this.Calendar.ColorKey);

      // The pens are created on each call and disposed at the end of Draw; DrawLane reads them
      // through the fields, so it only works while Draw is running.
      if (settings.GridStyle == LineStyle.Solid)
        _lanePen = new System.Drawing.Pen(style.LineColor);
      else
        if (settings.GridStyle == LineStyle.Invisible)
        _lanePen = new Pen(Color.Transparent);

      if (settings.InnerGridStyle == LineStyle.Solid)
        _laneInnerPen = new System.Drawing.Pen(style.LineColor);
      else
        if (settings.InnerGridStyle == LineStyle.Invisible)
        _laneInnerPen = new Pen(Color.Transparent);

      #region Compute space to skip at top

      // Scroll position of row must be relative to its group!
      int skip = 0;
      // Subtracts the RowCount of each earlier sibling until this row is reached or the scroll is
      // used up. The remainder is how many of this row's own rows are hidden; zero or less means
      // none. Example: scroll 5 and a first sibling with RowCount 3 leave 2 hidden rows in the row
      // at index 1.
      int scroll = Parent.ScrollPosition.Y;
      while (scroll > 0)
      {
        if (skip == _index)
          break;

        // The cast assumes every earlier sibling is a ResourceRowCell.
        ResourceRowCell prev =
          Parent.Children[skip] as ResourceRowCell;
        scroll -= prev.RowCount;
        skip++;
      }

      #endregion
                  
      #region Draw row header (if not in group header mode)
      // In group header mode the header sits beside the lanes, so it is drawn even when the row is
      // partly scrolled, shortened from the top by the hidden rows.
      if (settings.RealGroupRowHeader)
      {
        Rectangle headerBounds = _headerBounds;

        if (scroll > 0)
        {
          // Example: two hidden rows with LaneSize 20 move the header top down 40 pixels and
          // shorten it by 40.
          headerBounds.Y += scroll * settings.LaneSize;
          headerBounds.Height -= scroll * settings.LaneSize;
        }

        // The custom-draw event gets the header rectangle as it was before the expand icon was
        // carved out of it.
        Rectangle tempHeaderBounds = headerBounds;

        painter.FillHeaderBackground(headerBounds, style);
        painter.DrawHeaderBorder(headerBounds, style);

        // The expand icon needs at least 14 pixels of header height and is drawn only in
        // left-to-right layout; the text then starts 8 pixels past the image.
        if (settings.RealExpandableRows && headerBounds.Height >= 14)
        {
          MindFusion.Drawing.GraphicsEx g = painter.Target;

          Image image = null;

          if (Expanded)
            image = this.Calendar.Images["Minus"] as Image;
          else
            image = this.Calendar.Images["Plus"] as Image;

          if(image != null)
            if (!this.Calendar.IsRightToLeft)
            {
              g.DrawImage(image, headerBounds.Left + 2, headerBounds.Top + 2);
              headerBounds.X += image.Width + 8;
              headerBounds.Width -= image.Width + 8;
            }
        }

        string text = this.Calendar.GetResourceName(_reference);

        painter.DrawHeaderText(text, headerBounds, style);

        // Custom drawing runs after the default header so handlers can paint over it; the dates
        // and durations are empty because a header has no time range.
        if (this.Calendar.ShouldRaiseDraw())
        {
          this.Calendar.RaiseDraw(
            CustomDrawElements.ResourceViewRowHeader, 
            style,
            tempHeaderBounds,
            text,
            painter.Target,
            _index,
            DateTime.MinValue,
            TimeSpan.Zero,
            TimeSpan.Zero,
            null,
            _reference
          );
        }
      }
      #endregion

      int firstLane = 0;
      int lastLane = _laneCount - 1;

      ArrayList laneBounds = new ArrayList();

      #region Compute first and last lane to draw

      // headerHeight is the part of the header still visible; DrawLane uses it as the height of
      // the ResourceViewCellComplete rectangle for the last lane.
      int headerHeight = _headerBounds.Height;
      if (scroll > 0)
        headerHeight -= scroll * settings.LaneSize;

      // Nothing of this row is hidden: start at lane 0. A collapsed row shows lane 0 only.
      if (scroll <= 0)
      {
        // by default - draw all lanes
        if (!Expanded)
          lastLane = firstLane;

        #region Draw row header for compact mode

        // Compact mode: the header strip above the lanes is the row's first row, so it is drawn
        // only while nothing of this row is scrolled off.
        if (!settings.RealGroupRowHeader)
        {
          Rectangle headerBounds = _headerBounds;

          Rectangle tempHeaderBounds = headerBounds;

          painter.FillHeaderBackground(headerBounds, style);
          painter.DrawHeaderBorder(headerBounds, style);

          if (settings.RealExpandableRows && headerBounds.Height >= 14)
          {
            MindFusion.Drawing.GraphicsEx g = painter.Target;

            Image image = null;

            if (Expanded)
              image = this.Calendar.Images["Minus"] as Image;
            else
              image = this.Calendar.Images["Plus"] as Image;

            if(image != null)
              if (!this.Calendar.IsRightToLeft)
              {
                g.DrawImage(image, headerBounds.Left + 2, headerBounds.Top + 2);
                headerBounds.X += image.Width + 8;
                headerBounds.Width -= image.Width + 8;
              }
          }

          string text2 = this.Calendar.GetResourceName(_reference);
          painter.DrawHeaderText(text2, headerBounds, style);

          if (this.Calendar.ShouldRaiseDraw())
          {
            this.Calendar.RaiseDraw(
              CustomDrawElements.ResourceViewRowHeader,
              style,
              tempHeaderBounds,
              text2,
              painter.Target,
              _index,
              DateTime.MinValue,
              TimeSpan.Zero,
              TimeSpan.Zero,
              null,
              _reference
            );
          }          
        }
        #endregion

        // A collapsed row in compact mode shows only its header, so no lanes are drawn and
        // laneBounds stays empty.
        bool draw = true;

        if (!Expanded)
        {
          if (!settings.RealGroupRowHeader)
          {
            draw = false;
          }
        }

        if (draw)
        {
          // draw all lanes in group header mode
          int laneY = _contentsBounds.Y;
          // Each lane is LaneSize high, stacked from the top of the contents and cut at its
          // bottom; in the Group view style every lane covers the whole contents height.
          for (int i = firstLane; i <= lastLane; i++)
          {
            Rectangle bnds = new Rectangle(
              _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

            if (bnds.Bottom > _contentsBounds.Bottom)
              bnds.Height = _contentsBounds.Bottom - bnds.Y;

            if (settings.ViewStyle == ResourceViewStyle.Group)
            {
              bnds.Height = _contentsBounds.Height;
            }

            // Lanes cut to zero or negative height are not painted but still get an entry in
            // laneBounds, so its entries keep matching lane numbers counted from firstLane.
            if (bnds.Height > 0)
              DrawLane(i, bnds, painter, headerHeight, (i == firstLane), (i == lastLane));

            // In compact mode the last lane of any row except the last becomes one pixel taller
            // after painting, so items laid out in it reach over the row separator; DrawLane draws
            // no bottom border for that lane.
            if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
                 (_index != Parent.Children.Count - 1))
              bnds.Height += 1;

            laneBounds.Add(bnds);

            laneY += settings.LaneSize;
          }
        }
      }
      else
      {
        // Rows of this row are hidden: the hidden count becomes the first lane shown, one less in
        // compact mode because the header is one of the hidden rows. Example: compact mode with
        // scroll 3 hides the header and lanes 0 and 1, so drawing starts at lane 2.
        firstLane = scroll;

        if (!settings.RealGroupRowHeader)
          firstLane--;

        int laneY = _contentsBounds.Y;
        // Lanes keep their unscrolled positions within the contents, firstLane lanes below its
        // top.
        laneY += firstLane * settings.LaneSize;
        for (int i = firstLane; i <= lastLane; i++)
        {
          Rectangle bnds = new Rectangle(
            _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

          if (bnds.Bottom > _contentsBounds.Bottom)
            bnds.Height = _contentsBounds.Bottom - bnds.Y;

          if (bnds.Height > 0)
            DrawLane(i, bnds, painter, headerHeight, (i == firstLane), (i == lastLane));

          if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
            (_index != Parent.Children.Count - 1))
            bnds.Height += 1;

          laneBounds.Add(bnds);

          laneY += settings.LaneSize;
        }
      }
      #endregion

      // Items are drawn after all lane backgrounds so they stay on top; laneBounds holds one
      // rectangle per lane from firstLane to lastLane.
      DrawItems(painter, firstLane, lastLane, laneBounds);

      base.Draw(context);

      // The pens are released and cleared here; the next Draw builds new ones.
      _lanePen.Dispose();
      _lanePen = null;

      _laneInnerPen.Dispose();
      _laneInnerPen = null;
    }

    /// <summary>
    /// Answers only for this row's own index: TimetableInfoHeader maps to the header and
    /// ResourceViewCell to the lane area, both converted to global coordinates.
    /// </summary>
    public override Rectangle GetElementRectangle(CalendarElement element, int index)
    {
      if (index == _index)
      {
        if (element == CalendarElement.TimetableInfoHeader)
          return ToGlobal(this, _headerBounds);

        if (element == CalendarElement.ResourceViewCell)
          return ToGlobal(this, _contentsBounds);
      }
            
      return base.GetElementRectangle(element, index);
    }

    /// <summary>
    /// Collapsed rows in compact mode show no items. In group header mode a collapsed row still
    /// passes its single lane, with drawCollapsed set.
    /// </summary>
    private void DrawItems(Painter painter, int firstLane, int lastLane, ArrayList laneBounds)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;

      if (!Expanded && !settings.RealGroupRowHeader)
        return;

      DateTime firstDate = GetFirstDate();
      DateTime lastDate = GetLastDate();
      DateTime firstVisibleDate = GetFirstVisibleDate();
      DateTime lastVisibleDate = GetLastVisibleDate();

      // With padding dates shown, items are fetched up to the last visible date even past the
      // row's last date; without them, the visible range is cut back to the last date so nothing
      // is painted beyond it.
      if (settings.ShowPaddingDates == State.Enabled)
        if (lastDate < lastVisibleDate)
          lastDate = lastVisibleDate;

      if ((lastVisibleDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
        lastVisibleDate = GetLastDate();

      // Items come keyed and ordered by start time, the order in which the item painter places
      // them in lanes.
      SortedList items = this.Calendar.GetAllItems(
        firstDate, lastDate, _reference, new ItemStartTimeComparer());

      ResourceItemPainter itemPainter = new ResourceItemPainter(
        this.Calendar, items, painter.Target, painter);
      bool drawCollapsed = (settings.RealGroupRowHeader && !Expanded);
      itemPainter.Process(
        firstVisibleDate, lastVisibleDate, firstLane, lastLane, 
        _laneCount, laneBounds, drawCollapsed);
    }

    /// <summary>
    /// Paints one lane as a run of timeline cells, each spanning one BottomTimelineSettings step: a
    /// weekend or normal fill, any selection overlay, grid lines and custom-draw events. rowHeight
    /// is the visible header height; first and last tell whether this is the first or last lane
    /// being drawn.
    /// </summary>
    private void DrawLane(int index, Rectangle laneBounds, Painter painter, int rowHeight, bool first, bool last)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      Style style = settings.Style;
      Style weekendStyle = settings.WeekendStyle;

      Rectangle remaining = laneBounds;

      // Per-resource brushes, when present, replace the style fills: PrimaryBrush for normal cells
      // and SecondaryBrush for weekend cells.
      CustomBrushes brushes = this.Calendar.GetResourceBrushes(_reference);

      MindFusion.Drawing.Brush primaryBrush = null;
      MindFusion.Drawing.Brush secondaryBrush = null;

      if (brushes != null)
      {
        primaryBrush = brushes.PrimaryBrush;
        secondaryBrush = brushes.SecondaryBrush;
      }

      TimelineSettings tlSettings = settings.BottomTimelineSettings;
      DateTime firstVisibleDate = DateTime.MinValue;
      DateTime lastVisibleDate = DateTime.MaxValue;
      firstVisibleDate = GetFirstVisibleDate();
      lastVisibleDate = GetLastVisibleDate();

      #region Draw background

      int boundsWidth = remaining.Width;
            
      // rng is the length of the visible range as measured by CalculateTimeSpan; every x below is
      // Left plus span divided by rng times the lane width. Example: rng 10 and width 500 put a
      // tick 2 units in at 100 pixels from the left edge.
      long rng = ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, lastVisibleDate, settings);

      // The first tick is the first unit boundary after the first visible date, passed through
      // GetNextDateNH and then moved by CellOffset units. If it lands after the first visible
      // date, the partial cell before it is painted afterwards as a padding cell.
      DateTime firstTickDate =
        ResourceViewHelper.GetFirstDateAfter(
          firstVisibleDate, tlSettings.Unit, tlSettings.UnitCount);
      firstTickDate = ResourceViewHelper.GetNextDateNH(firstTickDate, settings, tlSettings.Unit, tlSettings.UnitCount);
      firstTickDate += ResourceViewHelper.GetTimeSpan(tlSettings.Unit, settings.CellOffset);
      DateTime greatestTickDate = firstTickDate;
      // bounds and colors get one entry per cell and tickDates one more, the end of the last cell,
      // so tickDates[i] and tickDates[i + 1] bound cell i.
      ArrayList bounds = new ArrayList();
      ArrayList colors = new ArrayList();
      ArrayList tickDates = new ArrayList();

      while (greatestTickDate < lastVisibleDate)
      {
        DateTime nextTickDate =
          ResourceViewHelper.GetNextDate(
            greatestTickDate, tlSettings.Unit, tlSettings.UnitCount);
        nextTickDate = ResourceViewHelper.GetNextDateNH(nextTickDate, settings, tlSettings.Unit, tlSettings.UnitCount);

        // Without padding dates, a cell whose end lies past the row's last date ends the walk.
        if ((nextTickDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
          break;

        int left = remaining.Left +
          (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, greatestTickDate, settings) / (float)rng) * boundsWidth);
        int top = remaining.Top;
        int right = remaining.Left + 
          (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, nextTickDate, settings) / (float)rng) * boundsWidth);
        int bottom = remaining.Bottom;

        Rectangle cellBounds = Rectangle.FromLTRB(left, top, right, bottom);
        // The rectangle is stored before clipping, so the border pass below uses the unclipped
        // edges while the fills use the clipped copy.
        bounds.Add(cellBounds);

        // Clip the cell to the lane horizontally so fills stay inside its edges.
        if (cellBounds.Left < remaining.Left)
        {
          cellBounds.Width = cellBounds.Right - remaining.Left;
          cellBounds.X = remaining.Left;
        }

        if (cellBounds.Right > remaining.Right)
          cellBounds.Width = remaining.Right - cellBounds.Left;

        Style cellStyle = null;

        // A cell counts as weekend when any day strictly inside it is one of the calendar's two
        // weekend days.
        if (IsWeekend(greatestTickDate, nextTickDate))
        {
          if (secondaryBrush != null)
            painter.FillBackground(cellBounds, secondaryBrush);
          else
            painter.FillBackground(cellBounds, weekendStyle);

          cellStyle = weekendStyle as Style;
        }
        else
        {
          if (primaryBrush != null)
            painter.FillBackground(cellBounds, primaryBrush);
          else
            painter.FillBackground(cellBounds, style);

          cellStyle = style;
        }

        // Selection.Ranges is a flat list of start and end dates in pairs, hence the step of 2.
        // Each range that overlaps the cell is cut to the cell, mapped to x coordinates, kept
        // inside the lane and filled with the selection style layered over the cell style.
        if (this.Calendar.IsResourceSelected(_reference))
        {
          ArrayList selRanges = this.Calendar.Selection.Ranges;
          for (int i = 0; i < selRanges.Count; i += 2)
          {
            DateTime fromSel = (DateTime)selRanges[i];
            DateTime toSel = (DateTime)selRanges[i + 1];
            DateTime clFrom = greatestTickDate;
            DateTime clTo = nextTickDate;
            // Two ranges overlap unless one ends before the other starts, so ranges that only
            // touch at an end still count.
            if (!(toSel < clFrom || clTo < fromSel))
            {
              if (fromSel < clFrom) fromSel = clFrom;
              if (toSel > clTo) toSel = clTo;

              int selLeft = remaining.Left + (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, fromSel, settings) / (float)rng) * boundsWidth);
              if (selLeft < remaining.Left) selLeft = remaining.Left;

              int selRight = remaining.Left + (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, toSel, settings) / (float)rng) * boundsWidth);
              if (selRight > remaining.Right) selRight = remaining.Right;

              Rectangle selBnds = Rectangle.FromLTRB(selLeft, top, selRight, bottom);

              Style fillStyle = new Style(
                this.Calendar.Selection.SelectedElementsStyle, cellStyle);
              painter.FillBackground(selBnds, fillStyle);
            }
          }
        }

        colors.Add(cellStyle);
        tickDates.Add(greatestTickDate);

        greatestTickDate = nextTickDate;
      }

      // Closing date of the last cell, so tickDates[i + 1] exists for every cell.
      tickDates.Add(greatestTickDate);

      #endregion

      #region Draw lane borders

      System.Drawing.Pen gridLinePen = new Pen(style.LineColor);

      bool firstBound = true;
      for (int i = 0; i < bounds.Count; i++)
      {
        Rectangle cellBounds = (Rectangle)bounds[i];
        Style cellStyle = colors[i] as Style;
        DateTime cellStartDate = (DateTime)tickDates[i];
        DateTime cellEndDate = (DateTime)tickDates[i + 1];

        int left = cellBounds.Left;
        int top = cellBounds.Top;
        int right = cellBounds.Right;
        int bottom = cellBounds.Bottom;

        // Only the first cell gets a left edge; every other left edge is the previous cell's right
        // edge. No vertical lines are drawn in right-to-left layout.
        if (firstBound)
        {
          if (!this.Calendar.IsRightToLeft)
            painter.Target.DrawLine(_lanePen, left, top, left, bottom - 1);

          firstBound = false;
        }

        // A right edge at or past the lane's right side is skipped so it does not land on the
        // border beyond the lane.
        if (!this.Calendar.IsRightToLeft && right < remaining.Right)
          painter.Target.DrawLine(_lanePen, right, top, right, bottom - 1);

        // Handlers get each non-empty cell with its start date, its length as duration and the
        // lane index as index.
        if (this.Calendar.ShouldRaiseDraw())
        {
          if (cellBounds.Width > 0 && cellBounds.Height > 0)
          {
            this.Calendar.RaiseDraw(
              CustomDrawElements.ResourceViewCell,
              cellStyle,
              cellBounds, 
              "", // we could draw text here
              painter.Target,
              index,
              cellStartDate,
              TimeSpan.Zero,
              cellEndDate - cellStartDate,
              null,
              _reference);
          }

          // For the last lane drawn, a ResourceViewCellComplete event follows for each cell with a
          // rectangle rowHeight pixels high that ends at the cell's bottom.
          if (last)
          { 
            Rectangle rr = cellBounds;
            rr.Y = cellBounds.Bottom - rowHeight;
            rr.Height = rowHeight;

            this.Calendar.RaiseDraw(
              CustomDrawElements.ResourceViewCellComplete,
              cellStyle,
              rr,
              "", // we could draw text here
              painter.Target,
              index,
              cellStartDate,
              TimeSpan.Zero,
              cellEndDate - cellStartDate,
              null,
              _reference);
          }
        }
      }
      #endregion

      // Padding cell: when the first tick falls after the first visible date, the stretch from the
      // tick before it up to it is painted the same way, with its left edge held inside the
      // contents in left-to-right layout.
      if (firstTickDate > firstVisibleDate)
      {
        DateTime paddingDate = ResourceViewHelper.GetPreviousDate(
          firstTickDate, tlSettings.Unit, tlSettings.UnitCount);
        paddingDate = ResourceViewHelper.GetPreviousDateNH(paddingDate, settings, tlSettings.Unit, tlSettings.UnitCount);

        int left =
          remaining.Left +
          (int)(((float)ResourceViewHelper.CalculateTimeSpan(
            firstVisibleDate, paddingDate, settings) / (float)rng) * boundsWidth);
        int top = remaining.Top;

        int right = remaining.Left +
          (int)(((float)ResourceViewHelper.CalculateTimeSpan(
            firstVisibleDate, firstTickDate, settings) / (float)rng) * boundsWidth);
        int bottom = remaining.Bottom;

        if (!this.Calendar.IsRightToLeft)
        {
          if (left < _contentsBounds.Left)
            left = _contentsBounds.Left;
        }

        Rectangle cellBounds = Rectangle.FromLTRB(left, top, right, bottom);

        Style cellStyle = null;

        if (IsWeekend(paddingDate, firstTickDate))
        {
          if (secondaryBrush != null)
            painter.FillBackground(cellBounds, secondaryBrush);
          else
            painter.FillBackground(cellBounds, weekendStyle);

          cellStyle = weekendStyle as Style;
        }
        else
        {
          if (primaryBrush != null)
            painter.FillBackground(cellBounds, primaryBrush);
          else
            painter.FillBackground(cellBounds, style);

          cellStyle = style;
        }

        if (this.Calendar.IsResourceSelected(_reference))
        {
          ArrayList selRanges = this.Calendar.Selection.Ranges;
          for (int i = 0; i < selRanges.Count; i += 2)
          {
            DateTime fromSel = (DateTime)selRanges[i];
            DateTime toSel = (DateTime)selRanges[i + 1];
            DateTime clFrom = paddingDate;
            DateTime clTo = firstTickDate;
            if (!(toSel < clFrom || clTo < fromSel))
            {
              if (fromSel < clFrom) fromSel = clFrom;
              if (toSel > clTo) toSel = clTo;

              int selLeft = remaining.Left + (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, fromSel, settings) / (float)rng) * boundsWidth);
              if (selLeft < remaining.Left) selLeft = remaining.Left;

              int selRight = remaining.Left + (int)(((float)ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, toSel, settings) / (float)rng) * boundsWidth);
              if (selRight > remaining.Right) selRight = remaining.Right;

              Rectangle selBnds = Rectangle.FromLTRB(selLeft, top, selRight, bottom);

              Style fillStyle = new Style(
                this.Calendar.Selection.SelectedElementsStyle, cellStyle);
              painter.FillBackground(selBnds, fillStyle);
            }
          }
        }

        if (!this.Calendar.IsRightToLeft)
          painter.Target.DrawLine(_lanePen, right, top, right, bottom - 1);

        // The padding cell's events report the first visible date, or for ResourceViewCellComplete
        // the end of the last cell, with zero durations.
        if (this.Calendar.ShouldRaiseDraw())
        {
          if (cellBounds.Width > 0 && cellBounds.Height > 0)
          {
            this.Calendar.RaiseDraw(
              CustomDrawElements.ResourceViewCell, 
              cellStyle, 
              cellBounds, 
              "", // we could draw text here
              painter.Target,
              index,
              firstVisibleDate,
              TimeSpan.Zero,
              TimeSpan.Zero,
              null,
              _reference);
          }

          if (last)
          {
            Rectangle rr = cellBounds;
            rr.Y = cellBounds.Bottom - rowHeight;
            rr.Height = rowHeight;

            this.Calendar.RaiseDraw(
              CustomDrawElements.ResourceViewCellComplete, 
              cellStyle, 
              rr, 
              "", // we could draw text here
              painter.Target,
              index,
              greatestTickDate,
              TimeSpan.Zero,
              TimeSpan.Zero,
              null,
              _reference);
          }
        }
      }

      // The bottom border is left out only for the last lane of a row that is not the last row, in
      // compact mode. Otherwise the lane drawn last uses the outer grid pen and every other lane
      // the inner grid pen.
      if ((index != _laneCount - 1)
          || settings.RealGroupRowHeader || (_index == Parent.Children.Count - 1))
      {
        // draw bottom border
        if (last)
        {
          painter.Target.DrawLine(
            _lanePen,
            remaining.Left, remaining.Bottom - 1,
            remaining.Right - 1, remaining.Bottom - 1);
        }
        else
        {
          painter.Target.DrawLine(
            _laneInnerPen,
            remaining.Left, remaining.Bottom - 1,
            remaining.Right - 1, remaining.Bottom - 1);
        }
      }
    }

    /// <summary>
    /// Finds the timeline cell of this lane that holds cellDate, walking ticks as DrawLane does but
    /// without the CellOffset shift, and returns it clipped to the lane, or Rectangle.Empty if no
    /// cell holds it. Both ends are inclusive, so a date on a tick boundary matches the earlier
    /// cell.
    /// </summary>
    private Rectangle GetCellBounds(Rectangle laneBounds, DateTime cellDate)
    {
      Rectangle remaining = laneBounds;
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      TimelineSettings tlSettings = settings.BottomTimelineSettings;
      DateTime firstVisibleDate = DateTime.MinValue;
      DateTime lastVisibleDate = DateTime.MaxValue;
      firstVisibleDate = GetFirstVisibleDate();
      lastVisibleDate = GetLastVisibleDate();

      int boundsWidth = remaining.Width;

      long rng = ResourceViewHelper.CalculateTimeSpan(firstVisibleDate, lastVisibleDate, settings);
            
      DateTime firstTickDate =
        ResourceViewHelper.GetFirstDateAfter(
          firstVisibleDate, tlSettings.Unit, tlSettings.UnitCount);
      firstTickDate = ResourceViewHelper.GetNextDateNH(firstTickDate, settings, tlSettings.Unit, tlSettings.UnitCount);
      DateTime greatestTickDate = firstTickDate;

      while (greatestTickDate < lastVisibleDate)
      {
        DateTime nextTickDate =
          ResourceViewHelper.GetNextDate(
            greatestTickDate, tlSettings.Unit, tlSettings.UnitCount);
        nextTickDate = ResourceViewHelper.GetNextDateNH(nextTickDate, settings, tlSettings.Unit, tlSettings.UnitCount);

        if ((nextTickDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
          break;

        if (greatestTickDate <= cellDate && cellDate <= nextTickDate)
        {
          int left =
            remaining.Left +
            (int)(((float)ResourceViewHelper.CalculateTimeSpan(
            firstVisibleDate, greatestTickDate, settings) / (float)rng) * boundsWidth);
          int top = remaining.Top;

          int right = remaining.Left + (int)(
            ((float)ResourceViewHelper.CalculateTimeSpan(
            firstVisibleDate, nextTickDate, settings) / (float)rng) * boundsWidth);
          int bottom = remaining.Bottom;

          Rectangle cellBounds = Rectangle.FromLTRB(left, top, right, bottom);

          if (cellBounds.Left < remaining.Left)
          {
            cellBounds.Width = cellBounds.Right - remaining.Left;
            cellBounds.X = remaining.Left;
          }

          if (cellBounds.Right > remaining.Right)
            cellBounds.Width = remaining.Right - cellBounds.Left;

          return cellBounds;
        }

        greatestTickDate = nextTickDate;
      }

      return Rectangle.Empty;
    }

    /// <summary>
    /// The ends are moved one tick inward so boundaries do not count: a cell from Saturday 00:00 to
    /// Sunday 00:00 tests only Saturday. Both inner ends are checked, then each whole day from the
    /// start; the result is true as soon as any day is FirstWeekendDay or SecondWeekendDay.
    /// </summary>
    private bool IsWeekend(DateTime from, DateTime to)
    {
      bool result = false;
      if ((from - to).TotalDays >= 7)
        result = true;

      if (!result)
      {
        DateTime pos0 = from + new TimeSpan(1);
        DateTime pos1 = to - new TimeSpan(1);

        if (pos0.DayOfWeek == this.Calendar.FirstWeekendDay ||
            pos0.DayOfWeek == this.Calendar.SecondWeekendDay ||
            pos1.DayOfWeek == this.Calendar.FirstWeekendDay ||
            pos1.DayOfWeek == this.Calendar.SecondWeekendDay)
        {
          result = true;
        }
        else
        {
          pos0 += TimeSpans.Day;
          // The walk adds whole days to pos0 and stops before pos1, whose day was already checked.
          while (pos0 < pos1)
          {
            if (pos0.DayOfWeek == this.Calendar.FirstWeekendDay ||
                pos0.DayOfWeek == this.Calendar.SecondWeekendDay) 
            {
              result = true;
              break;
            }
                  
            pos0 += TimeSpans.Day;
          }
        }
      }

      return result;
    }

    /// <summary>
    /// Fills info for a point in this row: header and expand icon first, then items, then the date
    /// under the point in the lane area, then child cells. It repeats Draw's scroll accounting so
    /// it tests what was painted.
    /// </summary>
    public override void HitTest(Point point, HitTestInfo info)
    {
      if (!ClientBounds.Contains(point.X, point.Y))
        return;

      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;

      Rectangle headerBounds = _headerBounds;

      #region Compute space to skip at top

      // Scroll position of row must be relative to its group!
      int skip = 0;
      int scroll = Parent.ScrollPosition.Y;
      while (scroll > 0)
      {
        if (skip == _index)
          break;

        ResourceRowCell prev =
          Parent.Children[skip] as ResourceRowCell;
        scroll -= prev.RowCount;
        skip++;
      }

      // Only group header mode moves the header down for hidden rows; in compact mode the header
      // is tested as laid out.
      if (settings.RealGroupRowHeader)
        if (scroll > 0)
        {
          headerBounds.Y += scroll * settings.LaneSize;
          headerBounds.Height -= scroll * settings.LaneSize;
        }

      #endregion
      
      #region Test row header
      // The resource is recorded for every point inside the row, whichever part is hit.
      this.Calendar.SetResourceToHitTestInfo(info, _reference);
      if (headerBounds.Contains(point.X, point.Y))
      {
        Rectangle expandIcon = Rectangle.Empty;
        // The expand icon's hit area is an 11-pixel square 4 pixels in from the header's corner,
        // used only in left-to-right layout and with the same 14-pixel minimum height as drawing.
        if (settings.RealExpandableRows && headerBounds.Height >= 14)
        {
          if (!this.Calendar.IsRightToLeft)
            expandIcon = new Rectangle(headerBounds.Left + 4, headerBounds.Top + 4, 11, 11);

          if (expandIcon.Contains(point.X, point.Y))
          {
            info.Result |= HitTestResults.ResourceViewExpandIcon;
          }
        }

        info.Index = _index;

        info.Result |= HitTestResults.ResourceViewRowHeader;
        info.Bounds = ToGlobal(this, headerBounds);

        // A header hit stops the item test below.
        info.ShouldStop = true;
      }
      #endregion

      ArrayList laneBounds = new ArrayList();

      #region Test items

      // Items are tested only when nothing has stopped the test and the caller asked for items;
      // unlike in Draw, lane rectangles here are not cut at the contents bottom.
      if (!info.ShouldStop && info.TestItems)
      {
        // process all displayed items
        DateTime firstDate = GetFirstDate();
        DateTime lastDate = GetLastDate();
        if (settings.ShowPaddingDates == State.Enabled)
        {
          DateTime lastVisibleDate = GetLastVisibleDate();
          if (lastDate < lastVisibleDate)
            lastDate = lastVisibleDate;
        }

        SortedList items = this.Calendar.GetAllItems(
          firstDate, lastDate, _reference, new ItemStartTimeComparer());

        ResourceItemTester testVisitor = new ResourceItemTester(
          this.Calendar, items, point, info);

        int firstLane = 0;
        int lastLane = _laneCount - 1;

        #region Compute first and last lane to test

        // Scroll position of row must be relative to its group!
        bool draw = true;

        if (scroll <= 0)
        {
          // by default - draw all lanes in case no scroll position is set
          if (!Expanded)
            lastLane = firstLane;

          if (!Expanded)
          {
            if (!settings.RealGroupRowHeader)
            {
              draw = false;
            }
          }

          if (draw)
          {
            // draw all lanes in group header mode
            int laneY = _contentsBounds.Y;
            for (int i = firstLane; i <= lastLane; i++)
            {
              Rectangle bnds = new Rectangle(
                _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);
              if (settings.ViewStyle == ResourceViewStyle.Group)
              {
                bnds.Height = _contentsBounds.Height;
              }

              if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
                   (_index != Parent.Children.Count - 1))
                bnds.Height += 1;

              laneBounds.Add(bnds);

              laneY += settings.LaneSize;
            }
          }
        }
        else
        {
          // Same first-lane rule as in Draw: the header counts as a hidden row in compact mode.
          firstLane = scroll;

          if (!settings.RealGroupRowHeader)
            firstLane--;

          int laneY = _contentsBounds.Y;
          laneY += firstLane * settings.LaneSize;
          for (int i = firstLane; i <= lastLane; i++)
          {
            Rectangle bnds = new Rectangle(
              _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

            if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
              (_index != Parent.Children.Count - 1))
              bnds.Height += 1;

            laneBounds.Add(bnds);

            laneY += settings.LaneSize;
          }
        }
        #endregion

        // A collapsed compact row has no lanes, so no item test runs.
        if (draw)
        {
          DateTime firstVisibleDate = GetFirstVisibleDate();
          DateTime lastVisibleDate = GetLastVisibleDate();

          bool drawCollapsed = (settings.RealGroupRowHeader && !Expanded);
          if ((lastVisibleDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
            lastVisibleDate = GetLastDate();

          testVisitor.Process(
            firstVisibleDate, lastVisibleDate, firstLane, 
            lastLane, _laneCount, laneBounds, drawCollapsed);
        }
      }
      #endregion

      #region Test date ruler
      // Runs even after a header or item hit: a point in the lane area adds the date flag and the
      // date under the point. info.Bounds becomes the timeline cell under the point only if
      // laneBounds was filled, which happens only when items were tested.
      if (_contentsBounds.Contains(point.X, point.Y))
      {
        Point p = point;
        info.Result |= HitTestResults.ResourceViewDate;
        // Assumes the parent is a ResourceViewCell, which maps points to times.
        info.Date = (Parent as ResourceViewCell).GetTimeFromPoint(p);
        info.ExactDate = info.Date;
        info.ShouldStop = true;

        foreach (Rectangle laneRectangle in laneBounds)
        {
          if (laneRectangle.Contains(p.X, p.Y))
          {
            info.Bounds = ToGlobal(this, GetCellBounds(
              laneRectangle, info.Date));
            break;
          }
        }
      }
      #endregion

      base.HitTest(point, info);
    }

    /// <summary>
    /// Adds to result the items this row would show, using HitTest's date range and lane layout
    /// with ResourceItemCollector as the visitor, then lets child cells add theirs. Unlike HitTest,
    /// Process runs even for a collapsed compact row, then with an empty laneBounds.
    /// </summary>
    public override void GetVisibleItems(ItemCollection result)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;

      Rectangle headerBounds = _headerBounds;

      #region Compute space to skip at top

      // Scroll position of row must be relative to its group!
      int skip = 0;
      int scroll = Parent.ScrollPosition.Y;
      while (scroll > 0)
      {
        if (skip == _index)
          break;

        ResourceRowCell prev =
          Parent.Children[skip] as ResourceRowCell;
        scroll -= prev.RowCount;

        skip++;
      }

      if (settings.RealGroupRowHeader)
        if (scroll > 0)
        {
          headerBounds.Y += scroll * settings.LaneSize;
          headerBounds.Height -= scroll * settings.LaneSize;
        }
      #endregion

      // process all displayed items
      DateTime firstDate = GetFirstDate();
      // Items past the row's last date up to the last visible date are included only when padding
      // dates are shown.
      DateTime lastDate = GetLastDate();
      if (settings.ShowPaddingDates == State.Enabled)
      {
        DateTime lastVisible = GetLastVisibleDate();
        if (lastDate < lastVisible)
          lastDate = lastVisible;
      }

      SortedList allItems = this.Calendar.GetAllItems(
        firstDate, lastDate, _reference, new ItemStartTimeComparer());

      ResourceItemCollector visitor = new ResourceItemCollector(
        this.Calendar, allItems, result);

      ArrayList laneBounds = new ArrayList();

      int firstLane = 0;
      int lastLane = _laneCount - 1;

      #region Compute first and last lane to test

      // Scroll position of row must be relative to its group!
      bool draw = true;

      if (scroll <= 0)
      {
        // by default - draw all lanes in case no scroll position is set
        if (!Expanded)
          lastLane = firstLane;

        if (!Expanded)
        {
          if (!settings.RealGroupRowHeader)
          {
            draw = false;
          }
        }

        if (draw)
        {
          // draw all lanes in group header mode
          int laneY = _contentsBounds.Y;
          for (int i = firstLane; i <= lastLane; i++)
          {
            Rectangle bnds = new Rectangle(
              _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);
            if (settings.ViewStyle == ResourceViewStyle.Group)
            {
              bnds.Height = _contentsBounds.Height;
            }

            if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
                 (_index != Parent.Children.Count - 1))
              bnds.Height += 1;

            laneBounds.Add(bnds);

            laneY += settings.LaneSize;
          }
        }
      }
      else
      {
        // Same first-lane rule as in Draw.
        firstLane = scroll;

        if (!settings.RealGroupRowHeader)
          firstLane--;

        int laneY = _contentsBounds.Y;
        laneY += firstLane * settings.LaneSize;
        for (int i = firstLane; i <= lastLane; i++)
        {
          Rectangle bnds = new Rectangle(
            _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

          if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
            (_index != Parent.Children.Count - 1))
            bnds.Height += 1;

          laneBounds.Add(bnds);

          laneY += settings.LaneSize;
        }
      }
      #endregion

      DateTime firstVisibleDate = GetFirstVisibleDate();
      DateTime lastVisibleDate = GetLastVisibleDate();

      bool drawCollapsed = (settings.RealGroupRowHeader && !Expanded);
      if ((lastVisibleDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
        lastVisibleDate = GetLastDate();

      visitor.Process(
        firstVisibleDate, lastVisibleDate, firstLane, 
        lastLane, _laneCount, laneBounds, drawCollapsed);

      base.GetVisibleItems(result);
    }

    /// <summary>
    /// Returns an item's global rectangle by running ResourceItemBoundsRetriever over the lanes
    /// Draw uses, including the cut at the contents bottom. Falls back to base for a collapsed
    /// compact row or an item not found. Items are fetched only up to the row's last date, even
    /// with padding dates shown.
    /// </summary>
    public override Rectangle GetItemRectangle(Item item)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      if (!Expanded && !settings.RealGroupRowHeader)
        return base.GetItemRectangle(item);

      DateTime firstDate = GetFirstDate();
      DateTime lastDate = GetLastDate();
      SortedList allItems = this.Calendar.GetAllItems(
        firstDate, lastDate, _reference, new ItemStartTimeComparer());

      ResourceItemBoundsRetriever visitor = new ResourceItemBoundsRetriever(
        this.Calendar, allItems, item);

      #region Compute space to skip at top

      // Scroll position of row must be relative to its group!
      int skip = 0;
      int scroll = Parent.ScrollPosition.Y;
      while (scroll > 0)
      {
        if (skip == _index)
          break;

        ResourceRowCell prev =
          Parent.Children[skip] as ResourceRowCell;
        scroll -= prev.RowCount;
        skip++;
      }
      #endregion

      int firstLane = 0;
      int lastLane = _laneCount - 1;

      ArrayList laneBounds = new ArrayList();

      #region Compute first and last lane to test

      // Scroll position of row must be relative to its group!
      if (scroll <= 0)
      {
        // by default - draw all lanes in case no scroll position is set
        if (!Expanded)
          lastLane = firstLane;

        bool draw = true;
        if (!Expanded)
          if (!settings.RealGroupRowHeader)
            draw = false;

        if (draw)
        {
          // draw all lanes in group header mode
          int laneY = _contentsBounds.Y;
          for (int i = firstLane; i <= lastLane; i++)
          {
            Rectangle bnds = new Rectangle(
              _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

            if (bnds.Bottom > _contentsBounds.Bottom)
              bnds.Height = _contentsBounds.Bottom - bnds.Y;

            if (settings.ViewStyle == ResourceViewStyle.Group)
            {
              bnds.Height = _contentsBounds.Height;
            }

            if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
                 (_index != Parent.Children.Count - 1))
              bnds.Height += 1;

            laneBounds.Add(bnds);

            laneY += settings.LaneSize;
          }
        }
      }
      else
      {
        // Same first-lane rule as in Draw.
        firstLane = scroll;

        if (!settings.RealGroupRowHeader)
          firstLane--;

        int laneY = _contentsBounds.Y;
        laneY += firstLane * settings.LaneSize;
        for (int i = firstLane; i <= lastLane; i++)
        {
          Rectangle bnds = new Rectangle(
            _contentsBounds.X, laneY, _contentsBounds.Width, settings.LaneSize);

          if (bnds.Bottom > _contentsBounds.Bottom)
            bnds.Height = _contentsBounds.Bottom - bnds.Y;

          if (((i == lastLane) && (!settings.RealGroupRowHeader)) && 
            (_index != Parent.Children.Count - 1))
            bnds.Height += 1;

          laneBounds.Add(bnds);

          laneY += settings.LaneSize;
        }
      }
      #endregion

      DateTime firstVisibleDate = GetFirstVisibleDate();
      DateTime lastVisibleDate = GetLastVisibleDate();

      bool drawCollapsed = (settings.RealGroupRowHeader && !Expanded);
      if ((lastVisibleDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
        lastVisibleDate = GetLastDate();

      visitor.Process(
        firstVisibleDate, lastVisibleDate, firstLane, 
        lastLane, _laneCount, laneBounds, drawCollapsed);

      if (visitor.Found)
      {
        Rectangle rect = visitor.Bounds;
        return ToGlobal(this, rect);
      }

      return base.GetItemRectangle(item);
    }

    /// <summary>
    /// Returns the lane an item lands in, as found by ResourceItemLaneRetriever: 1 for a collapsed
    /// compact row and -1 when the item is not found.
    /// </summary>
    public int GetItemLane(Item item)
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      if (!Expanded && !settings.RealGroupRowHeader)
        return 1;

      DateTime firstDate = GetFirstDate();
      DateTime lastDate = GetLastDate();
      SortedList allItems = this.Calendar.GetAllItems(
        firstDate, lastDate, _reference, new ItemStartTimeComparer());

      ResourceItemLaneRetriever visitor = new ResourceItemLaneRetriever(
        this.Calendar, allItems, item);

      int firstLane = 0;
      int lastLane = _laneCount - 1;

      // Only lane indexes matter, so every lane gets an empty rectangle, and the range is the
      // whole row rather than the visible part, so items out of view are still found.
      ArrayList laneBounds = new ArrayList();
      for (int i = firstLane; i <= lastLane; i++)
      {
        laneBounds.Add(Rectangle.Empty);
      }

      DateTime firstVisibleDate = GetFirstDate();
      DateTime lastVisibleDate = GetLastDate();

      bool drawCollapsed = (settings.RealGroupRowHeader && !Expanded);
      if ((lastVisibleDate > GetLastDate()) && (settings.ShowPaddingDates != State.Enabled))
        lastVisibleDate = GetLastDate();

      visitor.Process(
        firstVisibleDate, lastVisibleDate, firstLane,
        lastLane, _laneCount, laneBounds, drawCollapsed);

      if (visitor.Found)
      {
        return visitor.Lane;
      }

      return -1;
    }

    /// <summary>
    /// Double dispatch: the visitor is told this cell is a resource row.
    /// </summary>
    public override void Accept(ICellVisitor visitor)
    {
      visitor.VisitResourceRowCell(this);
    }

    /// <summary>
    /// Splits the client area into _headerBounds and _contentsBounds. Group header mode takes a
    /// RowHeaderSize-wide strip on the left, capped at the row width; compact mode takes a
    /// LaneSize-high strip on top, capped at the row height. Example: a 600 by 80 area with
    /// RowHeaderSize 100 gives a 100-wide header and 500-wide contents starting 100 pixels in.
    /// </summary>
    public override void UpdateBounds()
    {
      Rectangle remaining = this.ClientBounds;
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;

      // An area that is both zero wide and zero high gives empty rectangles.
      if (remaining.Width == 0 && remaining.Height == 0)
      {
        _headerBounds = Rectangle.Empty;
        _contentsBounds = Rectangle.Empty;
        return;
      }

      Style visStyle = settings.Style;

      _headerBounds = Rectangle.Empty;
      if (settings.RealGroupRowHeader)
      {
        _headerBounds = remaining;

        int requestedWidth = settings.RowHeaderSize;
        if (requestedWidth > remaining.Width)
          requestedWidth = remaining.Width;

        // In right-to-left layout neither rectangle is narrowed, so header and contents both cover
        // the whole client area.
        if (!this.Calendar.IsRightToLeft)
        {
          _headerBounds.Width = requestedWidth;

          remaining.X += requestedWidth;
          remaining.Width -= requestedWidth;
        }
      }
      else
      {
        _headerBounds = remaining;

        int requestedHeight = settings.LaneSize;
        if (requestedHeight > remaining.Height)
          requestedHeight = remaining.Height;

        _headerBounds.Height = requestedHeight;

        remaining.Y += requestedHeight;
        remaining.Height -= requestedHeight;
      }

      _contentsBounds = remaining;
    }

    /// <summary>
    /// Sets _laneCount to the largest number of this resource's items that overlap at once, which
    /// is the number of lanes the row needs, and never less than 1. A collapsed expandable row
    /// keeps one lane. RowCount, Draw and the item visitors all depend on this count.
    /// </summary>
    public void UpdateLanes()
    {
      ResourceViewSettings settings = this.Calendar.ResourceViewSettings;
      TimelineSettings tlSettings = settings.BottomTimelineSettings;

      _laneCount = 1;

      if (settings.RealExpandableRows)
        if (!Expanded)
          return;

      DateTime firstDate = GetFirstDate();
      DateTime lastDate = GetLastDate();
      if (settings.ShowPaddingDates == State.Enabled)
      {
        DateTime lastVisibleDate = GetLastVisibleDate();
        if (lastDate < lastVisibleDate)
          lastDate = lastVisibleDate;
      }

      SortedList items = this.Calendar.GetAllItems(
        firstDate, lastDate, _reference, new ItemStartTimeComparer());

      // End times come from CalculateEndDate, given the cell size, one timeline step in ticks and
      // a graphics object, so the span counted for each item is the one it returns rather than the
      // item's own end time.
      float cellSize = ResourceViewHelper.GetCellSize(this.Calendar);

      DateTime firstTickDate = GetFirstDate();
      DateTime secondTickDate =
        ResourceViewHelper.GetNextDate(
        firstTickDate, tlSettings.Unit, tlSettings.UnitCount);
      // rng is the length in ticks of one timeline step, measured from the row's first date.
      long rng = secondTickDate.Ticks - firstTickDate.Ticks;

      MindFusion.Drawing.GraphicsEx g =
        new MindFusion.Drawing.GraphicsEx(this.Calendar.CreateGraphics());
      // itemEndTimes holds the items still running at the current item's start; its size after
      // each addition is the overlap at that moment.
      Hashtable itemEndTimes = new Hashtable();
      int maxLaneCount = 1;

      // Sweep in start-time order: drop items ending at or before this item's start, add this
      // item, keep the peak. Example with end times A 9-11, B 10-12, C 11-13: counts go 1, then 2,
      // then A drops and the count is 2 again, so two lanes.
      foreach (Item item in items.Keys)
      {
        if (itemEndTimes.Count == 0)
        {
          DateTime endTime =
            ResourceViewHelper.CalculateEndDate(
              item, this.Calendar, g, cellSize, rng);
          itemEndTimes.Add(item, endTime);
        }
        else
        {
          DateTime startTime = item.StartTime;

          // Removal waits until after the scan because a Hashtable cannot be changed while it is
          // enumerated.
          ArrayList toRemove = new ArrayList();
          foreach (Item key in itemEndTimes.Keys)
          {
            DateTime endTime = (DateTime)itemEndTimes[key];
            if (endTime <= startTime)
              toRemove.Add(key);
          }

          foreach (Item key in toRemove)
          {
            itemEndTimes.Remove(key);
          }

          DateTime newEndTime =
            ResourceViewHelper.CalculateEndDate(
              item, this.Calendar, g, cellSize, rng);
          itemEndTimes.Add(item, newEndTime);

          maxLaneCount = Math.Max(maxLaneCount, itemEndTimes.Count);
        }
      }

      // The graphics object is only needed for measuring end times.
      g.Dispose();

      _laneCount = maxLaneCount;
      if (_laneCount < 1) _laneCount = 1;
    }

    /// <summary>
    /// All date limits come from the parent, so the rows under one parent share its timeline.
    /// </summary>
    public override DateTime GetFirstDate()
    {
      return Parent.GetFirstDate();
    }

    public override DateTime GetLastDate()
    {
      return Parent.GetLastDate();
    }

    public override DateTime GetFirstVisibleDate()
    {
      return Parent.GetFirstVisibleDate();
    }

    public override DateTime GetLastVisibleDate()
    {
      return Parent.GetLastVisibleDate();
    }

    public override void OverrideVisibleRange(int rows, int columns)
    {
      base.OverrideVisibleRange(rows, columns);
    }

    public override Rectangle HeaderBounds
    { 
      get { return _headerBounds; }
    }

    public override Rectangle ContentsBounds
    {
      get { return _contentsBounds; }
    }

    /// <summary>
    /// Number of lane-high rows this row takes for scroll accounting: 1 when collapsed with
    /// expandable rows, the lane count in group header mode, and one more for the header strip in
    /// compact mode. Draw and HitTest subtract these counts from the parent's scroll position.
    /// </summary>
    public override int RowCount
    {
      get 
      {
        ResourceViewSettings settings = this.Calendar.ResourceViewSettings;

        if (settings.RealExpandableRows)
          if (!Expanded)
            return 1;

        if (settings.RealGroupRowHeader)
          return _laneCount;

        return _laneCount + 1;
      }
    }

    /// <summary>
    /// The Group view style always reports expanded, whatever was set. Setting it does not
    /// recompute _laneCount; UpdateLanes reads it when it runs.
    /// </summary>
    public bool Expanded
    {
      get 
      {
        if (this.Calendar.ResourceViewSettings.ViewStyle == ResourceViewStyle.Group)
          return true;

        return _expanded;
      }

      set 
      {
        if (_expanded == value)
          return;

        _expanded = value;
      }
    }

    public Resource Reference
    {
      get { return _reference; }
    }

    public bool FirstVisible
    {
      get { return _firstVisible; }
      set { _firstVisible = value; }
    }

    /// <summary>
    /// Set by UpdateBounds and passed through ToGlobal before being handed out for elements, hits
    /// or items.
    /// </summary>
    Rectangle _headerBounds;
    Rectangle _contentsBounds;

    /// <summary>
    /// Lanes needed by overlapping items, set by UpdateLanes and never below 1.
    /// </summary>
    private int _laneCount = 1;
    
    Resource _reference;
    bool _expanded;
        
    /// <summary>
    /// Position among the parent's children; scroll accounting subtracts the RowCount of each
    /// sibling before it.
    /// </summary>
    private int _index;

    /// <summary>
    /// Created at the start of Draw and disposed and cleared at its end.
    /// </summary>
    private Pen _lanePen;
    private Pen _laneInnerPen;

    private bool _firstVisible;
  }
}
