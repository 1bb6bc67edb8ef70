/*
 * Edits the start and stop channels of one group channel range. The spinners show each stored
 * value plus one, and OK subtracts one before saving. On OK, Validate checks the range and sets
 * the group's dimming flag. Only after it passes are the values written, the range created or
 * saved, and the group's dimming saved under a progress indicator. Group and ChannelRange must
 * both be set before the form loads.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring
{
	public class GroupChannelRangeForm : PCconfigToolApp.UI.Base.PCconfigToolBaseForm
	{
		#region Public properties

		public Group Group
		{
			get;
			set;
		}

		public GroupChannelRange ChannelRange
		{
			get;
			set;
		}

		#endregion

		#region Constructor

		public GroupChannelRangeForm()
		{
			InitializeComponent();
		}
		#endregion


		#region Events

		private void GroupChannelRangeForm_Load(object sender, EventArgs e)
		{
			lblGroupChannelRange.Text = ConfigResources.GroupChannelRange;
			lblRangeStart.Text = ConfigResources.RangeStart;
			lblRangeStop.Text = ConfigResources.RangeStop;

			// A stored 0 shows as 1, which matches the spinner minimum of 1.
			numericUpDownRangeStart.Value = ChannelRange.RangeStart + 1;//We are storing the PCCT representation, not tool representation
			numericUpDownRangeStop.Value = ChannelRange.RangeStop + 1;
		}

		private void BtnOK_Click(object sender, EventArgs e)
		{
			// Converts back to the stored form: a spinner value of 5 becomes 4, so the spinners' 1
			// to 32768 maps to 0 to 32767.
			int rangeStart = (int)numericUpDownRangeStart.Value - 1;
			int rangeStop = (int)numericUpDownRangeStop.Value - 1;
			// Validate shows its own message and returns before anything is written when the range
			// is rejected.
			if (!Validate(rangeStart, rangeStop))
				return;

			try
			{
				ProcessWithIndeterminateProgress(() =>
				{
					ChannelRange.RangeStart = rangeStart;
					ChannelRange.RangeStop = rangeStop;
					ChannelRange.RangeStartDisplay = rangeStart + 1; //very important here, these need to be auto-correcting to be in tool representation (i.e. +1)
					ChannelRange.RangeStopDisplay = rangeStop + 1;   //very important here, these need to be auto-correcting to be in tool representation (i.e. +1)

					// A new range is created once and then marked not new, so a later save on the
					// same object updates it instead of creating a duplicate.
					if (ChannelRange.IsNew)
					{
						GroupChannelRange.Create(ChannelRange.GroupId, ChannelRange.RangeStart, ChannelRange.RangeStop, ChannelRange.RangeIndex);
						ChannelRange.IsNew = false;
					}
					else
					{
						ChannelRange.Save();
					}

					// Save the group because of possible FadeBehavior update
					Group.SaveDimming();
				});
			}
			catch (LumaCANMessageLostException)
			{
				// The form stays open, but ChannelRange already holds the new values in memory.
				MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
				MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				return;
			}

			Close();
		}

		private void BtnCancel_Click(object sender, EventArgs e)
		{
			Close();
		}

		#endregion

		#region Private methods

		/// <summary>
		/// Stops at the first failed check, shows a message and returns false. When every check
		/// passes, it also sets Group.IsDimmingGroup as a side effect.
		/// </summary>
		private bool Validate(int rangeStart, int rangeStop)
		{
			if (rangeStart > rangeStop)
			{
				MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
				MessageBox.Show(ConfigResources.ChannelRangeStartValidationError, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				return false;
			}
			// DRC relays are appended to the regular relay list so that both kinds can be looked
			// up by channel.
			var allregularRelays = Relay.GetAllRelays();
			var allDRCRelays = DRCRelay.GetAllDRCRelays();
			foreach (DRCRelay relayItem in allDRCRelays)
			{
				allregularRelays.Add((Relay)relayItem);
			}
			var allRelays = allregularRelays;
			var allRelaysMap = new Dictionary<int, Relay>();
			foreach (var relay in allRelays) //add dictionary for easy lookup
			{
				// When two relays share a channel, the first one stays in the map and the
				// duplicate is only logged.
				if (!allRelaysMap.ContainsKey(relay.Channel))
					allRelaysMap.Add(relay.Channel, relay);
				else
					Logger.LogMessage("Group channel range validation detected duplicate channels in system");
				
			}
			bool hasDimming = false;
			bool hasNondimming = false;
			// Every channel from start to stop must have a relay, and they must all be dimming or
			// all non-dimming. For example, 2..4 fails if channel 3 has no relay, or if 2 is
			// dimming and 4 is not. Because start is never above stop, at least one flag is set.
			for (int i = rangeStart; i <= rangeStop; i++)
			{
				if (!allRelaysMap.ContainsKey(i))
				{
					MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
					MessageBox.Show(ConfigResources.ChannelRangeChannelsNotAssigned, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
					return false;
				}
				if (Relay.IsDimmingRelayType(allRelaysMap[i]))
					hasDimming = true;
				else
					hasNondimming = true;

				if (hasDimming && hasNondimming)
				{
					MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
					MessageBox.Show(ConfigResources.ChannelRangesMixError, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
					return false;

				}
					
			}

			if (Group.Ranges.Count > 0)
			{
				// The kind check is skipped when the range being edited is the group's only range,
				// since it alone decides the group's kind.
				if (!(Group.Ranges.Count == 1 && !ChannelRange.IsNew))
				{
					if (hasDimming != Group.IsDimmingGroup)
					{
						MessageBox.Show(ConfigResources.DimmingGroupRelayAddError, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
						return false;
					}
				}
			}

			if (hasNondimming && Group.isGroupAssignedToAreaWithPartialOnOff())
			{
				MessageBox.Show(ConfigResources.InvalidPartialOnOffGroup, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				return false;
			}

			if (hasDimming && Group.isGroupAssignedToAreaWithStrictNonDimmingBehavior())
			{
				MessageBox.Show("This group can not be assigned dimming channels as it is assigned to a device that is used in an area whose schedule has Behavior 12.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
				return false;
			}

			// Done here so that Group.SaveDimming in BtnOK_Click stores the kind found in the
			// range.
			Group.IsDimmingGroup = hasDimming;

			return true;
		}

		#endregion

		#region Designer stuff

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Label lblGroupChannelRange;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Label lblRangeStart;
		private System.Windows.Forms.Label lblRangeStop;
		/// <summary>
		/// Both spinners allow 1 to 32768 in the shown numbering.
		/// </summary>
		private System.Windows.Forms.NumericUpDown numericUpDownRangeStart;
		private System.Windows.Forms.NumericUpDown numericUpDownRangeStop;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblGroupChannelRange = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.lblRangeStart = new System.Windows.Forms.Label();
			this.lblRangeStop = new System.Windows.Forms.Label();
			this.numericUpDownRangeStart = new System.Windows.Forms.NumericUpDown();
			this.numericUpDownRangeStop = new System.Windows.Forms.NumericUpDown();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRangeStart)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRangeStop)).BeginInit();
			this.SuspendLayout();
			// 
			// lblGroupChannelRange
			// 
			this.lblGroupChannelRange.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblGroupChannelRange.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			this.lblGroupChannelRange.Location = new System.Drawing.Point(188, 157);
			this.lblGroupChannelRange.Name = "lblGroupChannelRange";
			this.lblGroupChannelRange.Size = new System.Drawing.Size(200, 20);
			this.lblGroupChannelRange.TabIndex = 15;
			this.lblGroupChannelRange.Text = "Group Channel Range";
			this.lblGroupChannelRange.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.btnCancel.Location = new System.Drawing.Point(344, 329);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(60, 20);
			this.btnCancel.TabIndex = 7;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.btnOK.Location = new System.Drawing.Point(284, 329);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(60, 20);
			this.btnOK.TabIndex = 6;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// lblRangeStart
			// 
			this.lblRangeStart.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblRangeStart.Location = new System.Drawing.Point(165, 222);
			this.lblRangeStart.Name = "lblRangeStart";
			this.lblRangeStart.Size = new System.Drawing.Size(113, 20);
			this.lblRangeStart.TabIndex = 14;
			this.lblRangeStart.Text = "Range Start";
			this.lblRangeStart.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// lblRangeStop
			// 
			this.lblRangeStop.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblRangeStop.Location = new System.Drawing.Point(165, 261);
			this.lblRangeStop.Name = "lblRangeStop";
			this.lblRangeStop.Size = new System.Drawing.Size(113, 20);
			this.lblRangeStop.TabIndex = 13;
			this.lblRangeStop.Text = "Range Stop";
			this.lblRangeStop.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// numericUpDownRangeStart
			// 
			this.numericUpDownRangeStart.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.numericUpDownRangeStart.Location = new System.Drawing.Point(284, 218);
			this.numericUpDownRangeStart.Maximum = new decimal(new int[] {32768,
            0,
            0,
            0});
			this.numericUpDownRangeStart.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.numericUpDownRangeStart.Name = "numericUpDownRangeStart";
			this.numericUpDownRangeStart.Size = new System.Drawing.Size(100, 20);
			this.numericUpDownRangeStart.TabIndex = 11;
			this.numericUpDownRangeStart.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// numericUpDownRangeStop
			// 
			this.numericUpDownRangeStop.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.numericUpDownRangeStop.Location = new System.Drawing.Point(284, 257);
			this.numericUpDownRangeStop.Maximum = new decimal(new int[] {
            32768,
            0,
            0,
            0});
			this.numericUpDownRangeStop.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.numericUpDownRangeStop.Name = "numericUpDownRangeStop";
			this.numericUpDownRangeStop.Size = new System.Drawing.Size(100, 20);
			this.numericUpDownRangeStop.TabIndex = 12;
			this.numericUpDownRangeStop.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			// 
			// GroupChannelRangeForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(578, 514);
			this.Controls.Add(this.lblRangeStart);
			this.Controls.Add(this.numericUpDownRangeStop);
			this.Controls.Add(this.lblGroupChannelRange);
			this.Controls.Add(this.numericUpDownRangeStart);
			this.Controls.Add(this.lblRangeStop);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "GroupChannelRangeForm";
			this.ShowIcon = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "";
			this.Load += new System.EventHandler(this.GroupChannelRangeForm_Load);
			this.Controls.SetChildIndex(this.btnCancel, 0);
			this.Controls.SetChildIndex(this.btnOK, 0);
			this.Controls.SetChildIndex(this.lblRangeStop, 0);
			this.Controls.SetChildIndex(this.numericUpDownRangeStart, 0);
			this.Controls.SetChildIndex(this.lblGroupChannelRange, 0);
			this.Controls.SetChildIndex(this.numericUpDownRangeStop, 0);
			this.Controls.SetChildIndex(this.lblRangeStart, 0);
			this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRangeStart)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRangeStop)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
