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
	}
}
