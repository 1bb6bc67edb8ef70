/*
 * Edits one Schedule: its name, which agenda runs on each weekday, and two grids listing its
 * exception calendars and its areas. Load either shows a Schedule the caller set, or creates a new
 * one and flags it IsNew. Activated refills the date range, both grids and the seven agenda
 * buttons each time the form regains focus, so edits made in child forms opened through
 * openNewForm appear on return. Save validates the name, stores it and clears IsNew before
 * closing. The Closed handler calls Delete on a schedule still flagged IsNew, meaning one that was
 * created on load but never saved. Agenda buttons and grid double-clicks pass this same Schedule
 * object to child forms.
 */
#region

using System;
using System.ComponentModel;
using System.Windows.Forms;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

#endregion

namespace PCconfigToolApp.UI.Controlling
{
	/// <summary>
	/// Schedule Detail form
	/// </summary>
	public class ScheduleDetailForm : PCconfigToolBaseForm
	{
		/// <summary>
		/// Container owning the two BindingSource components; it is disposed in Dispose.
		/// </summary>
		private IContainer components;
		private Label lblSchedule;
		private BindingSource bindingSourceAreas;
		private Label lblName;
		private PCconfigToolBaseTextBox tbName;
		private PCconfigToolBaseDataGrid dgAreas;
		private Button btnSave;
		private Button btnCancel;
		private Label lblMon;
		private Label lblTues;
		private Label lblWed;
		private Label lblThu;
		private Label lblFri;
		private Label lblSat;
		private Label lblSun;
		private Button btnMonAgenda;
		private Button btnTueAgenda;
		private Button btnWedAgenda;
		private Button btnThuAgenda;
		private Button btnFriAgenda;
		private Button btnSatAgenda;
		private Button btnSunAgenda;
		private Label lblDateRangeEffective;
		private Button btnEditDateRange;
		private PCconfigToolBaseDataGrid dgCalendars;
		private BindingSource bindingSourceCalendars;
		private SplitContainer splitContainer1;
		private Label lblId;

		/// <summary>
		/// Class constructor
		/// </summary>
		public ScheduleDetailForm()
		{
			// Must run first: it creates the controls whose text is set below, and any of them
			// would still be null before it.
			InitializeComponent();

			lblSchedule.Text = ControlResources.ScheduleDetails;
			lblName.Text = CommonResources.Name;
			// Load appends the Id to this text, so the label ends with the separator. For example,
			// with resource text "Id" and Id 7, the label reads "Id:  7".
			lblId.Text = ConfigResources.Id + @":  ";

			lblDateRangeEffective.Text = CommonResources.DateRangeEffective;

			lblMon.Text = ControlResources.MondayAbbreivation;
			lblTues.Text = ControlResources.TuesdayAbbreviation;
			lblWed.Text = ControlResources.WednesdayAbbreviation;
			lblThu.Text = ControlResources.ThursdayAbbreviation;
			lblFri.Text = ControlResources.FridayAbbreviation;
			lblSat.Text = ControlResources.SaturdayAbbreviation;
			lblSun.Text = ControlResources.SundayAbbreviation;

			btnSave.Text = CommonResources.OK;
			btnCancel.Text = CommonResources.Cancel;

            // Same limit the designer sets; it bounds the name that Validate checks and that Save
            // stores as Description.
            tbName.MaxLength = 25;
		}

		/// <summary>
		/// Gets and sets schedule
		/// </summary>
		public Schedule Schedule { get; set; }

		/// <summary>
		/// Event fires when form load
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void ScheduleDetailForm_Load(object sender, EventArgs e)
		{
			// A caller that edits an existing schedule sets Schedule before showing the form; null
			// means a new schedule is wanted.
			if (Schedule != null)
			{
				PopulateSchedule();
			}
			else
			{
				try
				{
					// If Create fails, the form closes while Schedule is still null. The return
					// skips IsNew and the Id label, and the Closed handler's null check then skips
					// Delete.
					Schedule = Schedule.Create();
				}
				catch (LumaCANMessageLostException)
				{
					MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
					Close();
					return;
				}
				// IsNew drives both the duplicate-name check in Validate and the delete in the
				// Closed handler.
				Schedule.IsNew = true;
			}

			// Appends with += to the constructor's text; Load runs once per form instance, so the
			// Id is added once.
			lblId.Text += Schedule.Id;
		}

		/// <summary>
		/// Populates all the fields
		/// </summary>
		private void PopulateSchedule()
		{
			// Only the name is filled here; the date range, grids and agenda buttons are refilled
			// by the Activated handler.
			tbName.Text = Schedule.Description;

		}

		/// <summary>
		/// Rebuilds the start and end date structs from the schedule's separate month, day and year
		/// fields, writes them back, and shows the range text on the button. The designer hides
		/// both the button and its label.
		/// </summary>
		private void PopulateDateRange()
		{
			HDUDateStruct startDate = new HDUDateStruct();
			HDUDateStruct endDate = new HDUDateStruct();
			startDate.Month = Schedule.EffectiveStartMonth;
			startDate.Day = Schedule.EffectiveStartDay;
			startDate.Year = Schedule.EffectiveStartYear;
			endDate.Month = Schedule.EffectiveStopMonth;
			endDate.Day = Schedule.EffectiveStopDay;
			endDate.Year = Schedule.EffectiveStopYear;

			Schedule.EffectiveStartDate = startDate;
			Schedule.EffectiveEndDate = endDate;

			btnEditDateRange.Text = Schedule.GetDateRangeText();
			// The "Always" text fits an 80-pixel button; any other text is a two-date range and
			// gets 161 pixels.
			if (btnEditDateRange.Text == ControlResources.Always)
			{
				btnEditDateRange.Size = new System.Drawing.Size(80, 20);
			}
			else
			{
				btnEditDateRange.Size = new System.Drawing.Size(161, 20);
			}
		}

		/// <summary>
		/// Populates calendars data grid
		/// </summary>
		private void PopulateExceptionCalendars()
		{
			// The items are typed as IEntityListItem so that calendars and the trailing add/delete
			// row can share one grid.
			var bindingList = new System.Collections.Generic.List<IEntityListItem>();
			foreach (Calendar calendar in Schedule.Calendars)
			{
				bindingList.Add(calendar);
			}
			// The add/delete row is always last. With no calendars, the grid shows only this row,
			// and double-clicking it opens the assignment form.
			bindingList.Add(new AddDelEntityListItem());
			// Mono reads a List's item type from its first item, an array's from its element type.
			bindingSourceCalendars.DataSource = bindingList.ToArray();

			// Setup the TableStyle for the output binding
			var tableStyles = new DataGridTableStyle();
			// Matches the element type name of the array bound above, so the grid applies this
			// style to its rows.
			tableStyles.MappingName = "IEntityListItem";

			// Create TextColumn to output descriptions
			var textColumns = new DataGridTextBoxColumn();
			// The only column shows each item's Description, which also covers the add/delete row.
			textColumns.MappingName = "Description";
			textColumns.HeaderText = ControlResources.Calendars;
			textColumns.Width = 115;
			tableStyles.GridColumnStyles.Add(textColumns);

			// This runs on every activation. Clearing first prevents a second style with the same
			// MappingName from being added to the collection.
			dgCalendars.TableStyles.Clear();
			dgCalendars.TableStyles.Add(tableStyles);

			// The bool array has one entry per column style, and this grid has one column.
			ConfigurationMgrLocal.resizeDataGridCols(dgCalendars, new bool[] { false });
		}

		/// <summary>
		/// Populates agendas data grid
		/// </summary>
		private void PopulateAgendas()
		{
			// Courier New marks days that have an agenda and Tahoma marks inactive ones. Both
			// fonts are created anew on each activation.
			var activeFont = new System.Drawing.Font("Courier New", 10, System.Drawing.FontStyle.Regular);
			var inactiveFont = new System.Drawing.Font("Tahoma", 10, System.Drawing.FontStyle.Regular);

			// A null agenda Id means the day has no agenda. The cast to short happens only inside
			// this non-null branch.
			if (Schedule.MondayAgenda.Id != null)
			{
				btnMonAgenda.Font = activeFont;
				btnMonAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.MondayAgenda.Id);
			}
			else
			{
				btnMonAgenda.Font = inactiveFont;
				btnMonAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.TuesdayAgenda.Id != null)
			{
				btnTueAgenda.Font = activeFont;
                btnTueAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.TuesdayAgenda.Id);
			}
			else
			{
				btnTueAgenda.Font = inactiveFont;
				btnTueAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.WednesdayAgenda.Id != null)
			{
				btnWedAgenda.Font = activeFont;
                btnWedAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.WednesdayAgenda.Id);
			}
			else
			{
				btnWedAgenda.Font = inactiveFont;
				btnWedAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.ThursdayAgenda.Id != null)
			{
				btnThuAgenda.Font = activeFont;
                btnThuAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.ThursdayAgenda.Id);
			}
			else
			{
				btnThuAgenda.Font = inactiveFont;
				btnThuAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.FridayAgenda.Id != null)
			{
				btnFriAgenda.Font = activeFont;
                btnFriAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.FridayAgenda.Id);
			}
			else
			{
				btnFriAgenda.Font = inactiveFont;
				btnFriAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.SaturdayAgenda.Id != null)
			{
				btnSatAgenda.Font = activeFont;
                btnSatAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.SaturdayAgenda.Id);
			}
			else
			{
				btnSatAgenda.Font = inactiveFont;
				btnSatAgenda.Text = ControlResources.Inactive;
			}

			if (Schedule.SundayAgenda.Id != null)
			{
				btnSunAgenda.Font = activeFont;
				btnSunAgenda.Text = Schedule.GetAgendaButtonText((short)Schedule.SundayAgenda.Id);
			}
			else
			{
				btnSunAgenda.Font = inactiveFont;
				btnSunAgenda.Text = ControlResources.Inactive;
			}
		}

		/// <summary>
		/// Populates areas data grid
		/// </summary>
		private void PopulateAreas()
		{
			// Same pattern as the calendars grid: areas first, then one add/delete row, bound as
			// an array.
			var bindingList = new System.Collections.Generic.List<IEntityListItem>();
			foreach (Area area in Schedule.Areas)
			{
				bindingList.Add(area);
			}
			bindingList.Add(new AddDelEntityListItem());
			// Mono reads a List's item type from its first item, an array's from its element type.
			bindingSourceAreas.DataSource = bindingList.ToArray();

			// Setup the TableStyle for the output binding
			var tableStyles = new DataGridTableStyle();
			tableStyles.MappingName = "IEntityListItem";

			// Create TextColumn to output descriptions
			var textColumns = new DataGridTextBoxColumn();
			textColumns.MappingName = "Description";
			textColumns.HeaderText = ConfigResources.Areas;
			textColumns.Width = 115;
			tableStyles.GridColumnStyles.Add(textColumns);

			dgAreas.TableStyles.Clear();
			dgAreas.TableStyles.Add(tableStyles);

			ConfigurationMgrLocal.resizeDataGridCols(dgAreas, new bool[] { false });
		}

		/// <summary>
		/// Event fires when Save button is clicked
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void BtnSave_Click(object sender, EventArgs e)
		{
			// Calls this form's own private Validate below, which hides the inherited
			// parameterless Validate with the same signature.
			if (Validate())
			{
                try
                {

                    // The trimmed name is stored before Save so the saved record carries it.
                    Schedule.Description = tbName.Text.Trim();
					// Save runs inside the progress helper. If it fails with the caught exception,
					// the form stays open with IsNew unchanged, so the user can retry or cancel.
					ProcessWithIndeterminateProgress(delegate
					{
						Schedule.Save();
					});
                }
                catch (LumaCANMessageLostException)
                {
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }

				// IsNew must be cleared before Close; otherwise the Closed handler would delete
				// the schedule just saved.
				Schedule.IsNew = false;
				Close();
			}
		}

		/// <summary>
		/// Event fires when Cancel button is clicked
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void BtnCancel_Click(object sender, EventArgs e)
		{
			// Closes without saving; a schedule still flagged new is removed by the Closed
			// handler.
			Close();
		}

		/// <summary>
		/// Event fires when Agenda button is clicked
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void BtnAgenda_Click(object sender, EventArgs e)
		{
            // Copies the edited name into Description so the agenda form sees it even though Save
            // has not run.
            Schedule.Description = tbName.Text.Trim();

			var detailForm = new AgendaDetailForm();

			detailForm.Schedule = Schedule;
			// The day is chosen from the clicked button's designer Name. A sender with any other
			// name leaves Agenda and DayEditing unset.
			switch (((Button)sender).Name)
			{
				case "btnMonAgenda":
					detailForm.Agenda = Schedule.MondayAgenda;
					detailForm.DayEditing = DayOfWeek.Monday;
					break;
				case "btnTueAgenda":
					detailForm.Agenda = Schedule.TuesdayAgenda;
					detailForm.DayEditing = DayOfWeek.Tuesday;
					break;
				case "btnWedAgenda":
					detailForm.Agenda = Schedule.WednesdayAgenda;
					detailForm.DayEditing = DayOfWeek.Wednesday;
					break;
				case "btnThuAgenda":
					detailForm.Agenda = Schedule.ThursdayAgenda;
					detailForm.DayEditing = DayOfWeek.Thursday;
					break;
				case "btnFriAgenda":
                    detailForm.Agenda = Schedule.FridayAgenda;
					detailForm.DayEditing = DayOfWeek.Friday;
					break;
				case "btnSatAgenda":
                    detailForm.Agenda = Schedule.SaturdayAgenda;
					detailForm.DayEditing = DayOfWeek.Saturday;
					break;
				case "btnSunAgenda":
                    detailForm.Agenda = Schedule.SundayAgenda;
					detailForm.DayEditing = DayOfWeek.Sunday;
					break;
			}

			// When the child form closes and this form reactivates, PopulateAgendas refreshes the
			// button text.
			openNewForm(this, detailForm);
		}

		/// <summary>
		/// Event fires when Edit Date Range button is clicked
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void BtnEditDateRange_Click(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Validates the form
		/// </summary>
		/// <returns>true for valid, false for invalid</returns>
		private bool Validate()
		{
			bool isValid = true;

			// A name made only of whitespace counts as empty.
			if (tbName.Text.Trim() == string.Empty)
			{
				MessageBox.Show(string.Format(CommonResources.FieldRequired, "Name"), CommonResources.Required, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				isValid = false;
			}
            else if (Schedule.IsNew && DBMgr.IsDuplicate("Schedule", "ScheduleName", tbName.Text.Trim()))
			{
				// Reached only for a new schedule whose trimmed name DBMgr reports as already
				// present in the Schedule table's ScheduleName column. The && skips that lookup
				// for existing schedules.
				MessageBox.Show(string.Format(CommonResources.RecordWithValueAlreadyExists, "schedule"), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				isValid = false;
			}

			// Because of the else-if, only the first failing rule shows a message.
			return isValid;
		}

		/// <summary>
		/// Event fires when form closed
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void ScheduleDetailForm_Closed(object sender, EventArgs e)
		{
			// Fires on Save, Cancel or closing the window. Only a schedule still flagged new is
			// deleted, and the null check covers a failed Create.
			if (Schedule != null && Schedule.IsNew)
				Schedule.Delete();
		}

		/// <summary>
		/// Event fires when data grid is resized
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void dgAreas_Resize(object sender, EventArgs e)
		{
			// Refits the column widths whenever the grid changes size, for example when the
			// splitter moves.
			ConfigurationMgrLocal.resizeDataGridCols(dgAreas, new bool[] { false });
		}

		/// <summary>
		/// Event fires when data grid is resized
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void dgCalendars_Resize(object sender, EventArgs e)
		{
			ConfigurationMgrLocal.resizeDataGridCols(dgCalendars, new bool[] { false });
		}

		/// <summary>
		/// Event fires when double clicked in data grid
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void dgAreas_DoubleClick(object sender, EventArgs e)
		{
			PCconfigToolBaseForm detailForm;
			// A null result means the current row is an Area. Any non-null result is the
			// add/delete row.
			switch (bindingSourceAreas.Current as AddDelEntityListItem)
			{
				case null:
					detailForm = new Configuring.Areas.AreaDetailForm();
					// The area to edit is handed over through ConfigurationMgr.CurrentArea rather
					// than through a property on the form.
					ConfigurationMgr.CurrentArea = (Area)bindingSourceAreas.Current;
					break;
				default:
					// The add/delete row opens the assignment form for this schedule's areas.
					detailForm = new AvailableAssignedForm();
					((AvailableAssignedForm)detailForm).ScheduleForAreas = Schedule;
					break;
			}
			openNewForm(this, detailForm);
		}

		/// <summary>
		/// Event fires when activated
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void ScheduleDetailForm_Activated(object sender, EventArgs e)
		{
			// Populate date range may have changed.
			PopulateDateRange();
			// Activated also fires on the first show, after Load has set Schedule, so the grids
			// are first filled here.
			PopulateAreas();

			PopulateExceptionCalendars();

			PopulateAgendas();

		}

		/// <summary>
		/// Event fires when double clicked in data grid
		/// </summary>
		/// <param name="sender">sender</param>
		/// <param name="e">EventArgs</param>
		private void dgCalendars_DoubleClick(object sender, EventArgs e)
		{
			PCconfigToolBaseForm detailForm;
			// A calendar row opens the agenda editor for that calendar; the add/delete row opens
			// the calendar assignment form.
			switch (bindingSourceCalendars.Current as AddDelEntityListItem)
			{
				case null:
					var selectedForm = new AgendaDetailForm();
					var selectedCalendar = (Calendar)bindingSourceCalendars.Current;

					selectedForm.Calendar = selectedCalendar;
					// The calendar's agenda is looked up by its AgendaId and handed to the editor
					// along with the calendar and the schedule.
					selectedForm.Agenda = Agenda.GetAgenda(selectedCalendar.AgendaId);
					selectedForm.Schedule = Schedule;
					detailForm = selectedForm;
					break;
				default:
					var availForm = new AvailableAssignedForm();
					availForm.ScheduleForCalendars = Schedule;
					detailForm = availForm;
					break;
			}

			openNewForm(this, detailForm);
		}

		/// <summary>
		/// Clean up any resources being used
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose(bool disposing)
		{
			// Components are disposed only on an explicit dispose and only if the container
			// exists.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            this.lblSchedule = new System.Windows.Forms.Label();
            this.bindingSourceAreas = new System.Windows.Forms.BindingSource(this.components);
            this.lblName = new System.Windows.Forms.Label();
            this.tbName = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.dgAreas = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblMon = new System.Windows.Forms.Label();
            this.lblTues = new System.Windows.Forms.Label();
            this.lblWed = new System.Windows.Forms.Label();
            this.lblThu = new System.Windows.Forms.Label();
            this.lblFri = new System.Windows.Forms.Label();
            this.lblSat = new System.Windows.Forms.Label();
            this.lblSun = new System.Windows.Forms.Label();
            this.btnMonAgenda = new System.Windows.Forms.Button();
            this.btnTueAgenda = new System.Windows.Forms.Button();
            this.btnWedAgenda = new System.Windows.Forms.Button();
            this.btnThuAgenda = new System.Windows.Forms.Button();
            this.btnFriAgenda = new System.Windows.Forms.Button();
            this.btnSatAgenda = new System.Windows.Forms.Button();
            this.btnSunAgenda = new System.Windows.Forms.Button();
            this.lblDateRangeEffective = new System.Windows.Forms.Label();
            this.btnEditDateRange = new System.Windows.Forms.Button();
            this.bindingSourceCalendars = new System.Windows.Forms.BindingSource(this.components);
            this.dgCalendars = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.lblId = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceAreas)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgAreas)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceCalendars)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgCalendars)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblSchedule
            // 
            this.lblSchedule.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSchedule.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblSchedule.Location = new System.Drawing.Point(212, 162);
            this.lblSchedule.Name = "lblSchedule";
            this.lblSchedule.Size = new System.Drawing.Size(160, 20);
            this.lblSchedule.TabIndex = 21;
            this.lblSchedule.Text = "Schedule Details";
            // 
            // lblName
            // 
            this.lblName.Location = new System.Drawing.Point(102, 203);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(50, 20);
            this.lblName.TabIndex = 20;
            this.lblName.Text = "Name";
            // 
            // tbName
            // 
            this.tbName.Location = new System.Drawing.Point(152, 200);
            this.tbName.MaxLength = 25;
            this.tbName.Name = "tbName";
            this.tbName.NumericEntryOnly = false;
            this.tbName.Size = new System.Drawing.Size(184, 20);
            this.tbName.TabIndex = 1;
            // 
            // dgAreas
            // 
            this.dgAreas.AllowNavigation = false;
            this.dgAreas.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgAreas.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgAreas.CaptionVisible = false;
            this.dgAreas.DataMember = "";
            this.dgAreas.DataSource = this.bindingSourceAreas;
            this.dgAreas.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgAreas.Location = new System.Drawing.Point(3, 3);
            this.dgAreas.Name = "dgAreas";
            this.dgAreas.ReadOnly = true;
            this.dgAreas.Size = new System.Drawing.Size(254, 106);
            this.dgAreas.TabIndex = 12;
            this.dgAreas.Resize += new System.EventHandler(this.dgAreas_Resize);
            this.dgAreas.DoubleClick += new System.EventHandler(this.dgAreas_DoubleClick);
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSave.Location = new System.Drawing.Point(317, 482);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(64, 20);
            this.btnSave.TabIndex = 13;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(381, 482);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(64, 20);
            this.btnCancel.TabIndex = 14;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // lblMon
            // 
            this.lblMon.Location = new System.Drawing.Point(103, 244);
            this.lblMon.Name = "lblMon";
            this.lblMon.Size = new System.Drawing.Size(32, 20);
            this.lblMon.TabIndex = 19;
            this.lblMon.Text = "Mon";
            this.lblMon.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblTues
            // 
            this.lblTues.Location = new System.Drawing.Point(103, 270);
            this.lblTues.Name = "lblTues";
            this.lblTues.Size = new System.Drawing.Size(32, 20);
            this.lblTues.TabIndex = 18;
            this.lblTues.Text = "Tue";
            this.lblTues.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblWed
            // 
            this.lblWed.Location = new System.Drawing.Point(103, 296);
            this.lblWed.Name = "lblWed";
            this.lblWed.Size = new System.Drawing.Size(32, 20);
            this.lblWed.TabIndex = 17;
            this.lblWed.Text = "Wed";
            this.lblWed.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblThu
            // 
            this.lblThu.Location = new System.Drawing.Point(103, 322);
            this.lblThu.Name = "lblThu";
            this.lblThu.Size = new System.Drawing.Size(32, 20);
            this.lblThu.TabIndex = 16;
            this.lblThu.Text = "Thu";
            this.lblThu.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblFri
            // 
            this.lblFri.Location = new System.Drawing.Point(103, 348);
            this.lblFri.Name = "lblFri";
            this.lblFri.Size = new System.Drawing.Size(32, 20);
            this.lblFri.TabIndex = 15;
            this.lblFri.Text = "Fri";
            this.lblFri.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblSat
            // 
            this.lblSat.Location = new System.Drawing.Point(103, 374);
            this.lblSat.Name = "lblSat";
            this.lblSat.Size = new System.Drawing.Size(32, 20);
            this.lblSat.TabIndex = 14;
            this.lblSat.Text = "Sat";
            this.lblSat.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblSun
            // 
            this.lblSun.Location = new System.Drawing.Point(103, 400);
            this.lblSun.Name = "lblSun";
            this.lblSun.Size = new System.Drawing.Size(32, 20);
            this.lblSun.TabIndex = 13;
            this.lblSun.Text = "Sun";
            this.lblSun.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnMonAgenda
            // 
            this.btnMonAgenda.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnMonAgenda.Location = new System.Drawing.Point(141, 244);
            this.btnMonAgenda.Name = "btnMonAgenda";
            this.btnMonAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnMonAgenda.TabIndex = 4;
            this.btnMonAgenda.Text = "Inactive";
            this.btnMonAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnTueAgenda
            // 
            this.btnTueAgenda.Location = new System.Drawing.Point(141, 270);
            this.btnTueAgenda.Name = "btnTueAgenda";
            this.btnTueAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnTueAgenda.TabIndex = 5;
            this.btnTueAgenda.Text = "Inactive";
            this.btnTueAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnWedAgenda
            // 
            this.btnWedAgenda.Location = new System.Drawing.Point(141, 296);
            this.btnWedAgenda.Name = "btnWedAgenda";
            this.btnWedAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnWedAgenda.TabIndex = 6;
            this.btnWedAgenda.Text = "Inactive";
            this.btnWedAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnThuAgenda
            // 
            this.btnThuAgenda.Location = new System.Drawing.Point(141, 322);
            this.btnThuAgenda.Name = "btnThuAgenda";
            this.btnThuAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnThuAgenda.TabIndex = 7;
            this.btnThuAgenda.Text = "Inactive";
            this.btnThuAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnFriAgenda
            // 
            this.btnFriAgenda.Location = new System.Drawing.Point(141, 348);
            this.btnFriAgenda.Name = "btnFriAgenda";
            this.btnFriAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnFriAgenda.TabIndex = 8;
            this.btnFriAgenda.Text = "Inactive";
            this.btnFriAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnSatAgenda
            // 
            this.btnSatAgenda.Location = new System.Drawing.Point(141, 374);
            this.btnSatAgenda.Name = "btnSatAgenda";
            this.btnSatAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnSatAgenda.TabIndex = 9;
            this.btnSatAgenda.Text = "Inactive";
            this.btnSatAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // btnSunAgenda
            // 
            this.btnSunAgenda.Location = new System.Drawing.Point(141, 400);
            this.btnSunAgenda.Name = "btnSunAgenda";
            this.btnSunAgenda.Size = new System.Drawing.Size(80, 20);
            this.btnSunAgenda.TabIndex = 10;
            this.btnSunAgenda.Text = "Inactive";
            this.btnSunAgenda.Click += new System.EventHandler(this.BtnAgenda_Click);
            // 
            // lblDateRangeEffective
            // 
            this.lblDateRangeEffective.Location = new System.Drawing.Point(12, 223);
            this.lblDateRangeEffective.Name = "lblDateRangeEffective";
            this.lblDateRangeEffective.Size = new System.Drawing.Size(155, 20);
            this.lblDateRangeEffective.TabIndex = 12;
            this.lblDateRangeEffective.Text = "Date Range Effective";
            this.lblDateRangeEffective.Visible = false;
            // 
            // btnEditDateRange
            // 
            this.btnEditDateRange.Enabled = false;
            this.btnEditDateRange.Location = new System.Drawing.Point(5, 241);
            this.btnEditDateRange.Name = "btnEditDateRange";
            this.btnEditDateRange.Size = new System.Drawing.Size(142, 23);
            this.btnEditDateRange.TabIndex = 3;
            this.btnEditDateRange.Text = "12/22/2008 - 12/22/2009";
            this.btnEditDateRange.Visible = false;
            this.btnEditDateRange.Click += new System.EventHandler(this.BtnEditDateRange_Click);
            // 
            // dgCalendars
            // 
            this.dgCalendars.AllowNavigation = false;
            this.dgCalendars.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgCalendars.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgCalendars.CaptionVisible = false;
            this.dgCalendars.DataMember = "";
            this.dgCalendars.DataSource = this.bindingSourceCalendars;
            this.dgCalendars.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgCalendars.Location = new System.Drawing.Point(3, 3);
            this.dgCalendars.Name = "dgCalendars";
            this.dgCalendars.ReadOnly = true;
            this.dgCalendars.Size = new System.Drawing.Size(254, 104);
            this.dgCalendars.TabIndex = 11;
            this.dgCalendars.Resize += new System.EventHandler(this.dgCalendars_Resize);
            this.dgCalendars.DoubleClick += new System.EventHandler(this.dgCalendars_DoubleClick);
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(297, 233);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.dgCalendars);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.dgAreas);
            this.splitContainer1.Size = new System.Drawing.Size(260, 226);
            this.splitContainer1.SplitterDistance = 112;
            this.splitContainer1.TabIndex = 22;
            // 
            // lblId
            // 
            this.lblId.Location = new System.Drawing.Point(2, 203);
            this.lblId.Name = "lblId";
            this.lblId.Size = new System.Drawing.Size(74, 20);
            this.lblId.TabIndex = 23;
            this.lblId.Text = "Id:";
            this.lblId.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // ScheduleDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblId);
            this.Controls.Add(this.lblSchedule);
            this.Controls.Add(this.lblName);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.btnEditDateRange);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblDateRangeEffective);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.tbName);
            this.Controls.Add(this.btnSunAgenda);
            this.Controls.Add(this.btnSatAgenda);
            this.Controls.Add(this.btnTueAgenda);
            this.Controls.Add(this.btnFriAgenda);
            this.Controls.Add(this.btnThuAgenda);
            this.Controls.Add(this.btnWedAgenda);
            this.Controls.Add(this.btnMonAgenda);
            this.Controls.Add(this.lblSun);
            this.Controls.Add(this.lblSat);
            this.Controls.Add(this.lblFri);
            this.Controls.Add(this.lblThu);
            this.Controls.Add(this.lblWed);
            this.Controls.Add(this.lblTues);
            this.Controls.Add(this.lblMon);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ScheduleDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.ScheduleDetailForm_Load);
            this.Closed += new System.EventHandler(this.ScheduleDetailForm_Closed);
            this.Activated += new System.EventHandler(this.ScheduleDetailForm_Activated);
            this.Controls.SetChildIndex(this.lblMon, 0);
            this.Controls.SetChildIndex(this.lblTues, 0);
            this.Controls.SetChildIndex(this.lblWed, 0);
            this.Controls.SetChildIndex(this.lblThu, 0);
            this.Controls.SetChildIndex(this.lblFri, 0);
            this.Controls.SetChildIndex(this.lblSat, 0);
            this.Controls.SetChildIndex(this.lblSun, 0);
            this.Controls.SetChildIndex(this.btnMonAgenda, 0);
            this.Controls.SetChildIndex(this.btnWedAgenda, 0);
            this.Controls.SetChildIndex(this.btnThuAgenda, 0);
            this.Controls.SetChildIndex(this.btnFriAgenda, 0);
            this.Controls.SetChildIndex(this.btnTueAgenda, 0);
            this.Controls.SetChildIndex(this.btnSatAgenda, 0);
            this.Controls.SetChildIndex(this.btnSunAgenda, 0);
            this.Controls.SetChildIndex(this.tbName, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.lblDateRangeEffective, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnEditDateRange, 0);
            this.Controls.SetChildIndex(this.splitContainer1, 0);
            this.Controls.SetChildIndex(this.lblName, 0);
            this.Controls.SetChildIndex(this.lblSchedule, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.lblId, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceAreas)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgAreas)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceCalendars)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgCalendars)).EndInit();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
		}
	}
}
