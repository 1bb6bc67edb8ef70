using System.Drawing;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Base
{
	/// <summary>
	/// The list grid of the tool forms. Each form sets its own look (TableStyles, CaptionVisible,
	/// AllowNavigation, HeaderForeColor, RowHeaderWidth).
	/// </summary>
	public class PCconfigToolBaseDataGrid : DataGrid
	{
		/// <summary>
		/// The green background of the grids on the Add device forms, matching the form's
		/// ShadeAddDeviceBackcolor.
		/// </summary>
		public static Color ShadeAddDeviceDatagridBackcolor
		{
			get
			{
				return Color.FromArgb(216, 239, 203);
			}
		}

		/// <summary>
		/// Mono's DataGrid starts an edit of the current cell on entry and ends it on leave, and
		/// throws when its rows are not laid out yet; such a grid is entered and left without it.
		/// </summary>
		protected override void OnEnter(System.EventArgs e)
		{
			try
			{
				base.OnEnter(e);
			}
			catch (System.IndexOutOfRangeException)
			{
			}
		}

		protected override void OnLeave(System.EventArgs e)
		{
			try
			{
				base.OnLeave(e);
			}
			catch (System.IndexOutOfRangeException)
			{
			}
		}
	}
}
