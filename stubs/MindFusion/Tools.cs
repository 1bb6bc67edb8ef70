// Stands in for the scheduling library's interactive tool contract (ITool) and the pointer
// state handed to a tool (ToolInfo), used by ItemTool and ColumnResizeTool.
using System;
using System.ComponentModel;
using System.Drawing;
using MindFusion.Drawing;

namespace MindFusion.Scheduling.Compact
{
	internal interface ITool
	{
		void Update(ToolInfo info);
		void Cancel();
		void Complete(Point mouse);
		void Draw(GraphicsEx graphics);
		bool RequiresRedraw { get; }
	}

	// Where the pointer is: its point and the date, lane and references under it.
	internal class ToolInfo
	{
		public Point Mouse;
		public DateTime Date;
		public DateTime ExactDate;
		public bool AllDay;
		public int ListLane;
		public Contact Contact;
		public Resource Resource;
		public Location Location;
		public Task Task;
	}
}

namespace MindFusion
{
	// The property grid converter of DateStyle: expands the style's properties.
	internal class LocalizableExpandableObjectConverter : ExpandableObjectConverter
	{
	}
}
