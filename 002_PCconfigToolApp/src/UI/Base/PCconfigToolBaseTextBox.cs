using System.Windows.Forms;

namespace PCconfigToolApp.UI.Base
{
	public class PCconfigToolBaseTextBox : System.Windows.Forms.TextBox
	{
		#region Private fields

		private int maxLength = 25;

		#endregion

		#region Public properties

		public bool NumericEntryOnly
		{
			get;
			set;
		}

		/// <summary>
		/// This is write-only and only sets the private field; it does not set the base TextBox
		/// MaxLength.
		/// </summary>
		public int MaxTextLength
		{
			set
			{
				maxLength = value;
			}
		}

		#endregion

		#region Constructors

		public PCconfigToolBaseTextBox()
		{

		}

		#endregion

		#region Private methods

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.ResumeLayout(false);

		}

		#endregion

		#region Protected methods

		/// <summary>
		/// Enter and apostrophe keys are swallowed before they reach the base handler; every other
		/// key passes through unchanged.
		/// </summary>
		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			switch (e.KeyChar)
			{
				case (char)Keys.Enter:
				case '\'':
					e.Handled = true;
					break;
				default:
					base.OnKeyPress(e);
					break;
			}
		}
		#endregion
	}
}
