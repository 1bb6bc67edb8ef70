using System.Drawing;
using System.Windows.Forms;

namespace PCconfigToolApp.UI
{
	public static class MessageBoxHelper
	{
		/// <summary>
		/// Call just before MessageBox.Show: the box that opens next is moved to the centre of the
		/// form. A one-shot timer runs inside the box's modal loop and moves the newest open
		/// form other than the given one; a box that is not a Form (the native one on Windows)
		/// is left where it is.
		/// </summary>
		public static void PrepToCenterMessageBoxOnForm(Form form)
		{
			Timer timer = new Timer();
			timer.Interval = 1;
			timer.Tick += delegate
			{
				timer.Dispose();
				if (form == null || form.IsDisposed || Application.OpenForms.Count == 0)
				{
					return;
				}
				Form box = Application.OpenForms[Application.OpenForms.Count - 1];
				if (box == form || !box.Modal)
				{
					return;
				}
				Rectangle area = form.RectangleToScreen(form.ClientRectangle);
				box.Location = new Point(area.Left + (area.Width - box.Width) / 2, area.Top + (area.Height - box.Height) / 2);
			};
			timer.Start();
		}
	}
}
