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
		public PCconfigToolBaseDataGrid()
		{
			// Mono's DataGrid leaves the edit box of a table style it no longer shows on view.
			TableStyles.CollectionChanged += delegate(object sender, System.ComponentModel.CollectionChangeEventArgs e)
			{
				foreach (Control control in Controls)
				{
					if (control is DataGridTextBox)
						control.Visible = false;
				}
				// A style for an unnamed DataTable has no MappingName; Mono names such a list
				// "DataRowView", so the style is added again under that name.
				DataGridTableStyle style = e.Element as DataGridTableStyle;
				System.ComponentModel.ITypedList list = DataSource as System.ComponentModel.ITypedList;
				if (e.Action == System.ComponentModel.CollectionChangeAction.Add && style != null && style.MappingName == ""
					&& list != null && list.GetListName(null) != "")
				{
					TableStyles.Remove(style);
					style.MappingName = list.GetListName(null);
					TableStyles.Add(style);
				}
			};
		}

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

		/// <summary>
		/// Mono's DataGrid moves to the new position of a BindingSource before it lays out the new
		/// rows, and throws; the grid is bound afresh first when its rows are behind the list.
		/// </summary>
		protected override void OnDataSourceChanged(System.EventArgs e)
		{
			base.OnDataSourceChanged(e);
			BindingSource source = DataSource as BindingSource;
			if (source != null)
			{
				source.PositionChanged -= DataSource_PositionChanged;
				source.PositionChanged += DataSource_PositionChanged;
			}
		}

		/// <summary>
		/// Mono's DataGrid throws when its list moves before it has a handle (a grid on a tab page
		/// not shown yet); such a grid gets its handle when it is bound.
		/// </summary>
		protected override void OnBindingContextChanged(System.EventArgs e)
		{
			if (!IsHandleCreated)
				CreateHandle();
			base.OnBindingContextChanged(e);
		}

		// The list that the grid's columns were last bound to.
		private object boundList;

		/// <summary>
		/// Mono's DataGrid also moves before its columns read a new list; the DataView swallows the
		/// throw, and the grid then takes no more clicks. Its columns are bound to a new list first.
		/// </summary>
		void DataSource_PositionChanged(object sender, System.EventArgs e)
		{
			BindingSource source = (BindingSource)sender;
			if (source.List != boundList)
			{
				boundList = source.List;
				source.ResetBindings(true);
			}
			try
			{
				if (source.Count > 0)
					GetCellBounds(source.Position, 0);
			}
			catch (System.SystemException ex) when (ex is System.ArgumentOutOfRangeException || ex is System.IndexOutOfRangeException)
			{
				SetDataBinding(null, DataMember);
				SetDataBinding(source, DataMember);
			}
		}
	}
}
