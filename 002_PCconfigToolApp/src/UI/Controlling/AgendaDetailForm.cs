/*
 * Edits one agenda: which weekdays of a schedule use it, and its list of transitions, which a
 * read-only grid shows with an extra "Add" row at the end. The caller sets Calendar, or else
 * Schedule, Agenda and DayEditing, before the form is shown. Load picks the mode from those
 * properties, and Activated rebuilds the grid each time the form regains focus. OK writes the
 * agenda into the schedule's day slots; if no day is checked, it offers to delete the agenda and
 * restores the slots when the user declines. Cancel deletes only an agenda that Load created.
 */
namespace PCconfigToolApp.UI.Controlling
{
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using PCconfigToolApp.Entities;
    using PCconfigToolApp.Exceptions;
    using PCconfigToolApp.UI.Base;
    using PCconfigToolApp.UI.StringResources;
    using System.Collections.Generic;

    /// <summary>
	/// Summary description for AgendaDetailForm.
	/// </summary>
	public partial class AgendaDetailForm : PCconfigToolBaseForm
	{
		/// <summary>
		/// The resource texts are set after InitializeComponent because the controls exist only
		/// from that point. They replace the designer's fixed texts.
		/// </summary>
		public AgendaDetailForm()
		{
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();

			this.lblAgenda.Text = ControlResources.Agenda;
			this.chkMon.Text = ControlResources.MondayAbbreivation;
			this.chkTue.Text = ControlResources.TuesdayAbbreviation;
			this.chkWed.Text = ControlResources.WednesdayAbbreviation;
			this.chkThu.Text = ControlResources.ThursdayAbbreviation;
			this.chkFri.Text = ControlResources.FridayAbbreviation;
			this.chkSat.Text = ControlResources.SaturdayAbbreviation;
			this.chkSun.Text = ControlResources.SundayAbbreviation;
			this.btnOK.Text = CommonResources.OK;
			this.btnCancel.Text = CommonResources.Cancel;
		}

        /// <summary>
        /// When Calendar is null, Load reads Agenda.Id and Schedule.Description, so Agenda and
        /// Schedule must both be set before the form loads.
        /// </summary>
        public PCconfigToolApp.Entities.Schedule Schedule { get; set; }
        public Agenda Agenda { get; set; }
        public PCconfigToolApp.Entities.Calendar Calendar { get; set; }
        /// <summary>
        /// Read only when Load creates a new agenda, to pre-check that single weekday.
        /// </summary>
        public DayOfWeek DayEditing { get; set; }

        #region|Events|

        private void AgendaDetailForm_Load(object sender, EventArgs e)
		{
            // Calendar mode: the label names the calendar and every day box is hidden. BtnOK_Click
            // then closes without touching any schedule.
            if (this.Calendar != null)
            {
                this.lblAgenda.Text = ControlResources.AgendaForCalendar + ": " + this.Calendar.Description;
                this.chkMon.Visible = false;
                this.chkTue.Visible = false;
                this.chkWed.Visible = false;
                this.chkThu.Visible = false;
                this.chkFri.Visible = false;
                this.chkSat.Visible = false;
                this.chkSun.Visible = false;
            }
            else
            {
                // A null Id means the agenda is not stored yet. The passed agenda is replaced by
                // one that Agenda.Create builds from the schedule Id cast to byte. It is marked
                // IsNew so that Cancel deletes it again.
                if (this.Agenda.Id == null)//agenda from swhedule. 
                {
                    this.lblAgenda.Text = ControlResources.AgendaForSchedule + ": " + this.Schedule.Description;
                    this.Agenda = Entities.Agenda.Create((byte)this.Schedule.Id);

                    this.Agenda.IsNew = true;
                    switch (this.DayEditing)
                    {
                        case System.DayOfWeek.Monday: this.chkMon.Checked = true; break;
                        case System.DayOfWeek.Tuesday: this.chkTue.Checked = true; break;
                        case System.DayOfWeek.Wednesday: this.chkWed.Checked = true; break;
                        case System.DayOfWeek.Thursday: this.chkThu.Checked = true; break;
                        case System.DayOfWeek.Friday: this.chkFri.Checked = true; break;
                        case System.DayOfWeek.Saturday: this.chkSat.Checked = true; break;
                        case System.DayOfWeek.Sunday: this.chkSun.Checked = true; break;
                    }
                }
                else
                {//agenda from master agenda table
                    this.lblAgenda.Text = ControlResources.AgendaForSchedule + ": " + this.Schedule.Description;
                    this.PopulateCheckBoxes();
                }
            }
		}

		/// <summary>
		/// Asks the schedule which days reference this agenda (a null Id is passed as 0) and checks
		/// those boxes. It only sets boxes to checked; it never clears one.
		/// </summary>
		private void PopulateCheckBoxes()
		{
			//based on the agenda id on the schedule, populate the 7 checkboxes accordingly. 
			List<System.DayOfWeek> daysForAgenda = Schedule.GetAgendaDaysForSchedule(this.Agenda.Id ?? 0);
			foreach(System.DayOfWeek day in daysForAgenda)
			{
				switch(day)
				{
					case System.DayOfWeek.Monday: this.chkMon.Checked = true; break;
					case System.DayOfWeek.Tuesday: this.chkTue.Checked = true; break;
					case System.DayOfWeek.Wednesday: this.chkWed.Checked = true; break;
					case System.DayOfWeek.Thursday: this.chkThu.Checked = true; break;
					case System.DayOfWeek.Friday: this.chkFri.Checked = true; break;
					case System.DayOfWeek.Saturday: this.chkSat.Checked = true; break;
					case System.DayOfWeek.Sunday: this.chkSun.Checked = true; break;
				}
			}
		}

		/// <summary>
		/// Copies the agenda's transitions into a new list and appends a placeholder row, then
		/// binds the list and rebuilds the grid's table style.
		/// </summary>
		private void PopulateAgendaBehaviors()
		{
			List<AgendaTransition> transitions = new List<AgendaTransition>();
			foreach (AgendaTransition transition in this.Agenda.Transitions.Values)
			{
				transitions.Add(transition);
			}

			AgendaTransition blank = new AgendaTransition();
			blank.SwitchDelay = 255;
			blank.OccSensorDelay = 255;
			blank.PhotocellDelay = 255;
			blank.BlinkwarnBlink = 255;
			blank.BlinkwarnOffDuration = 255;
			blank.BlinkwarnOffOverride = 255;
			// A null TransitionTimeDescription is how dgBehaviors_DoubleClick recognises this
			// placeholder as the "Add" row and applies the transition limit to it.
			blank.TransitionTimeDescription = null;
			blank.Description = CommonResources.Add;
			transitions.Add(blank);

			this.bindingSourceBehaviors.DataSource = transitions;

			// DataGrid applies a table style only when its MappingName matches the list name the
			// grid derives from its data source.
			DataGridTableStyle tableStyleBehaviors = new DataGridTableStyle();
			tableStyleBehaviors.MappingName = "AgendaTransition";
			
			DataGridTextBoxColumn TransitionTime = new DataGridTextBoxColumn();
			TransitionTime.MappingName = "TransitionTimeDescription";
			TransitionTime.HeaderText = ControlResources.StartTime;
			TransitionTime.Width = 60;
			TransitionTime.NullText = string.Empty;
			tableStyleBehaviors.GridColumnStyles.Add(TransitionTime);

			DataGridTextBoxColumn behavior = new DataGridTextBoxColumn();
			behavior.MappingName = "Description";
			behavior.HeaderText = ControlResources.Behavior;
			behavior.Width = 185;
			tableStyleBehaviors.GridColumnStyles.Add(behavior);

			// Clearing first is needed because this runs on every activation, and a second style
			// with the same mapping name would not be accepted by the collection.
			this.dgBehaviors.TableStyles.Clear();
			this.dgBehaviors.TableStyles.Add(tableStyleBehaviors);

			//make sure the behavior column is the one that stretches. 
			ConfigurationMgrLocal.resizeDataGridCols(this.dgBehaviors, new bool[] { true, false });
		}

		/// <summary>
		/// Only an agenda created by Load in this session is deleted. The schedule slots are left
		/// as they were, because OK did not run.
		/// </summary>
		private void BtnCancel_Click(object sender, EventArgs e)
		{
			if (this.Agenda.IsNew)
			{
				this.Agenda.Delete();
			}
			this.Close();
		}

		/// <summary>
		/// In calendar mode OK only closes, since the day boxes were hidden.
		/// </summary>
		private void BtnOK_Click(object sender, EventArgs e)
		{
            if (this.Calendar != null)
            {
                this.Close();
                return;
            }
			// The seven current slot references are saved first so that a declined deletion can
			// restore them exactly.
			bool agendaSelected = false;
			Agenda oldMon = this.Schedule.MondayAgenda;
			Agenda oldTue = this.Schedule.TuesdayAgenda;
			Agenda oldWed = this.Schedule.WednesdayAgenda;
			Agenda oldThu = this.Schedule.ThursdayAgenda;
			Agenda oldFri = this.Schedule.FridayAgenda;
			Agenda oldSat = this.Schedule.SaturdayAgenda;
			Agenda oldSun = this.Schedule.SundayAgenda;

			// A checked day points its slot at this agenda. An unchecked day is cleared to an
			// empty Agenda only if it held this agenda's Id. Example: agenda 5 on Mon and Tue, Wed
			// holding agenda 7, user unchecks Tue: Mon stays 5, Tue becomes empty, Wed keeps 7.
			if (this.chkMon.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.MondayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.MondayAgenda.Id == this.Agenda.Id)
					this.Schedule.MondayAgenda = new Agenda();
			}
			if (this.chkTue.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.TuesdayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.TuesdayAgenda.Id == this.Agenda.Id)
					Schedule.TuesdayAgenda = new Agenda();
			}
			if (this.chkWed.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.WednesdayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.WednesdayAgenda.Id == this.Agenda.Id)
					Schedule.WednesdayAgenda = new Agenda();
			}
			if (this.chkThu.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.ThursdayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.ThursdayAgenda.Id == this.Agenda.Id)
					Schedule.ThursdayAgenda = new Agenda();
			}
			if (this.chkFri.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.FridayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.FridayAgenda.Id == this.Agenda.Id)
					Schedule.FridayAgenda = new Agenda();
			}
			if (this.chkSat.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.SaturdayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.SaturdayAgenda.Id == this.Agenda.Id)
					Schedule.SaturdayAgenda = new Agenda();
			}
			if (this.chkSun.Checked)
			{//a day is checked
				agendaSelected = true;
				Schedule.SundayAgenda = this.Agenda;
			}
			else
			{
				if (Schedule.SundayAgenda.Id == this.Agenda.Id)
					Schedule.SundayAgenda = new Agenda();
			}

			if (agendaSelected)
			{
				this.Close();
			}
			else
			{//We are going to delete the agenda from the database. So ask the user if that is really what they want to do. 

				// No day checked means the schedule no longer uses the agenda. The confirmation
				// defaults to No (Button2).
				DialogResult result = System.Windows.Forms.MessageBox.Show(StringResources.ControlResources.ConfirmDeleteAgenda, CommonResources.ConfirmCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2);
				if (result == DialogResult.Yes)
				{
					try
					{
						// If the deletion throws LumaCANMessageLostException, an error box is
						// shown and the method returns with the form still open. The day slots are
						// not restored in that case.
						this.ProcessWithIndeterminateProgress(delegate
						{
							this.Agenda.Delete();
						});
					}
					catch (LumaCANMessageLostException)
					{
						MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
						return;
					}
					this.Close();
				}
				else
				{//revert settings
					// On No, all seven slots get their saved references back and the form stays
					// open for further edits.
					this.Schedule.MondayAgenda = oldMon;
					this.Schedule.TuesdayAgenda = oldTue;
					this.Schedule.WednesdayAgenda = oldWed;
					this.Schedule.ThursdayAgenda = oldThu;
					this.Schedule.FridayAgenda = oldFri;
					this.Schedule.SaturdayAgenda = oldSat;
					this.Schedule.SundayAgenda = oldSun;
				}
			}
		}

		/// <summary>
		/// Reapplies the column widths whenever the grid's size changes.
		/// </summary>
		private void dgBehaviors_Resize(object sender, System.EventArgs e)
		{
			//make sure the behavior column is the one that stretches. 
			ConfigurationMgrLocal.resizeDataGridCols(this.dgBehaviors, new bool[] { true, false });
		}

		/// <summary>
		/// Activated fires on first show and again whenever focus returns, for example after
		/// AgendaEditBehaviorForm closes, so the grid shows any transition added or changed there.
		/// </summary>
		private void AgendaDetailForm_Activated(object sender, System.EventArgs e)
		{
			this.PopulateAgendaBehaviors();
		}

		private void dgBehaviors_DoubleClick(object sender, System.EventArgs e)
		{
			// The "Add" row is refused once the agenda already has 24 or more transitions.
			// Existing rows can still be opened.
			AgendaTransition selectedTransition = (AgendaTransition)this.bindingSourceBehaviors.Current;

			if ((selectedTransition.TransitionTimeDescription == null)
				&& (this.Agenda.Transitions.Count >= 24))
			{
				MessageBox.Show(ControlResources.MaxAgendaTransitionsError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				return;
			}

			// The edit form gets this agenda, the selected row (possibly the placeholder), and the
			// schedule Id stamped onto the agenda before it opens.
			AgendaEditBehaviorForm form = new AgendaEditBehaviorForm();
			form.Agenda = this.Agenda;
			form.AgendaTransition = selectedTransition;
			form.Agenda.ScheduleId = this.Schedule.Id;

			this.openNewForm(this, form);
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if (this.bindingSourceBehaviors.Count > 1) //>1 because last item in list is always "Add" and is not a real transition that can be deleted. 
			{
				AgendaTransition selectedTransition = (AgendaTransition)this.bindingSourceBehaviors.Current;

				// The placeholder row has no TransitionTime and is skipped, so only stored
				// transitions can be deleted, after a confirmation that defaults to No.
				if (selectedTransition.TransitionTime != null)
				{
					DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, CommonResources.ConfirmCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
					if (result == DialogResult.Yes)
					{
						this.ProcessWithIndeterminateProgress(delegate
						{
							selectedTransition.Delete();
							// ResetTransitions runs after the delete, and the grid is rebuilt
							// afterwards so that the removed row disappears.
							this.Agenda.ResetTransitions();
						}); 
						this.PopulateAgendaBehaviors();
					}
				}
			}
		}

        #endregion
	}
}
