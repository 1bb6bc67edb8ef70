/*
 * A double-buffered DataGridView whose Enter key press, after the normal handling, also raises its
 * Click event.
 */
using System;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Base
{
	internal class PCconfigToolBaseDataGridView : DataGridView
	{
		public PCconfigToolBaseDataGridView()
		{
			base.DoubleBuffered = true;
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			if (e.KeyChar == '\r')
			{
				OnClick(new EventArgs());
			}
		}
	}
}
