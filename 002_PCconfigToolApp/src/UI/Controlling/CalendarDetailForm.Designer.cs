namespace PCconfigToolApp.UI.Controlling
{
    partial class CalendarDetailForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            MindFusion.Scheduling.Schedule schedule1 = new MindFusion.Scheduling.Schedule();
            this.bindingSourceCalendar = new System.Windows.Forms.BindingSource(this.components);
            this.btnAddQuickFill = new System.Windows.Forms.Button();
            this.lblCalendarDetail = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblCalendarName = new System.Windows.Forms.Label();
            this.tbName = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.calendarMindFusion = new MindFusion.Scheduling.Compact.Calendar();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceCalendar)).BeginInit();
            this.SuspendLayout();
            // 
            // btnAddQuickFill
            // 
            this.btnAddQuickFill.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAddQuickFill.Location = new System.Drawing.Point(208, 448);
            this.btnAddQuickFill.Name = "btnAddQuickFill";
            this.btnAddQuickFill.Size = new System.Drawing.Size(65, 20);
            this.btnAddQuickFill.TabIndex = 4;
            this.btnAddQuickFill.Text = "Quick Fill";
            this.btnAddQuickFill.Click += new System.EventHandler(this.BtnAddQuickFill_Click);
            // 
            // lblCalendarDetail
            // 
            this.lblCalendarDetail.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblCalendarDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblCalendarDetail.Location = new System.Drawing.Point(219, 162);
            this.lblCalendarDetail.Name = "lblCalendarDetail";
            this.lblCalendarDetail.Size = new System.Drawing.Size(156, 20);
            this.lblCalendarDetail.TabIndex = 10;
            this.lblCalendarDetail.Text = "Calendar Detail";
            // 
            // btnSave
            // 
            this.btnSave.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSave.Location = new System.Drawing.Point(273, 448);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(65, 20);
            this.btnSave.TabIndex = 5;
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // lblCalendarName
            // 
            this.lblCalendarName.Location = new System.Drawing.Point(140, 204);
            this.lblCalendarName.Name = "lblCalendarName";
            this.lblCalendarName.Size = new System.Drawing.Size(147, 20);
            this.lblCalendarName.TabIndex = 9;
            this.lblCalendarName.Text = "Name";
            // 
            // tbName
            // 
            this.tbName.Location = new System.Drawing.Point(190, 200);
            this.tbName.Name = "tbName";
            this.tbName.NumericEntryOnly = false;
            this.tbName.Size = new System.Drawing.Size(227, 20);
            this.tbName.TabIndex = 0;
            // 
            // calendarMindFusion
            // 
            this.calendarMindFusion.AllowAutoScroll = true;
            this.calendarMindFusion.AllowInplaceCreate = true;
            this.calendarMindFusion.AllowInplaceEdit = true;
            this.calendarMindFusion.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.calendarMindFusion.ButtonOffset = 2;
            this.calendarMindFusion.ButtonSize = 0;
            this.calendarMindFusion.ContactNameFormat = "F M L";
            this.calendarMindFusion.Culture = new System.Globalization.CultureInfo("en-US");
            this.calendarMindFusion.Date = new System.DateTime(2009, 3, 11, 0, 0, 0, 0);
            this.calendarMindFusion.DelayInplaceEdit = true;
            this.calendarMindFusion.DragItemsOnDisabledAreas = true;
            this.calendarMindFusion.EnableDragCreate = false;
            this.calendarMindFusion.EndDate = new System.DateTime(2009, 2, 21, 0, 0, 0, 0);
            this.calendarMindFusion.EnsureVisibleSelection = true;
            this.calendarMindFusion.FirstWeekendDay = System.DayOfWeek.Saturday;
            this.calendarMindFusion.HScrollerSmallChange = 1;
            this.calendarMindFusion.HScrollPos = 0;
            this.calendarMindFusion.InteractiveItemType = typeof(MindFusion.Scheduling.Appointment);
            this.calendarMindFusion.ItemScroll = 0;
            this.calendarMindFusion.Location = new System.Drawing.Point(143, 243);
            this.calendarMindFusion.MinItemLength = 0;
            this.calendarMindFusion.Name = "calendarMindFusion";
            schedule1.DisableReminders = false;
            schedule1.RemindersCheckInterval = 30;
            this.calendarMindFusion.Schedule = schedule1;
            this.calendarMindFusion.Size = new System.Drawing.Size(295, 185);
            this.calendarMindFusion.StartEditAfterModify = false;
            this.calendarMindFusion.TabIndex = 1;
            this.calendarMindFusion.Text = "calendar1";
            this.calendarMindFusion.Theme = MindFusion.Scheduling.Compact.ThemeType.WindowsXP;
            this.calendarMindFusion.VScrollerSmallChange = 1;
            this.calendarMindFusion.VScrollPos = 0;
            this.calendarMindFusion.Click += new System.EventHandler(this.calendarMindFusion_Click);
            this.calendarMindFusion.GotFocus += new System.EventHandler(this.CalendarMindFusion_GotFocus);
            this.calendarMindFusion.LostFocus += new System.EventHandler(this.CalendarMindFusion_LostFocus);
            this.calendarMindFusion.Resize += new System.EventHandler(this.calendarMindFusion_Resize);
            this.calendarMindFusion.VisibleDateChanged += new MindFusion.Scheduling.Compact.DateChangedEventHandler(this.CalendarMindFusion_VisibleDateChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(338, 448);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(65, 20);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // CalendarDetailForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.calendarMindFusion);
            this.Controls.Add(this.tbName);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblCalendarDetail);
            this.Controls.Add(this.lblCalendarName);
            this.Controls.Add(this.btnAddQuickFill);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CalendarDetailForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.CalendarDetailForm_Load);
            this.Closed += new System.EventHandler(this.CalendarDetailForm_Closed);
            this.Activated += new System.EventHandler(this.CalendarDetailForm_Activated);
            this.Controls.SetChildIndex(this.btnAddQuickFill, 0);
            this.Controls.SetChildIndex(this.lblCalendarName, 0);
            this.Controls.SetChildIndex(this.lblCalendarDetail, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.tbName, 0);
            this.Controls.SetChildIndex(this.calendarMindFusion, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceCalendar)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Button btnAddQuickFill;
        private System.Windows.Forms.BindingSource bindingSourceCalendar;
        private System.Windows.Forms.Label lblCalendarDetail;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Label lblCalendarName;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox tbName;
        private MindFusion.Scheduling.Compact.Calendar calendarMindFusion;
        private System.Windows.Forms.Button btnCancel;
    }
}
