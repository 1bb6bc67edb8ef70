namespace PCconfigToolApp.UI.UserControls
{
    partial class ControllingNavigationUC
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.btnSchedules = new System.Windows.Forms.Button();
            this.btnClock = new System.Windows.Forms.Button();
            this.btnCalendar = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // btnSchedules
            // 
            this.btnSchedules.Location = new System.Drawing.Point(10, 2);
            this.btnSchedules.Name = "btnSchedules";
            this.btnSchedules.Size = new System.Drawing.Size(72, 20);
            this.btnSchedules.TabIndex = 0;
            this.btnSchedules.Text = "Schedules";
            this.btnSchedules.Click += new System.EventHandler(this.BtnSchedules_Click);
            // 
            // btnClock
            // 
            this.btnClock.Location = new System.Drawing.Point(154, 2);
            this.btnClock.Name = "btnClock";
            this.btnClock.Size = new System.Drawing.Size(72, 20);
            this.btnClock.TabIndex = 2;
            this.btnClock.Text = "Clock";
            this.btnClock.Click += new System.EventHandler(this.BtnMain_Click);
            // 
            // btnCalendar
            // 
            this.btnCalendar.Location = new System.Drawing.Point(82, 2);
            this.btnCalendar.Name = "btnCalendar";
            this.btnCalendar.Size = new System.Drawing.Size(72, 20);
            this.btnCalendar.TabIndex = 1;
            this.btnCalendar.Text = "Calendars";
            this.btnCalendar.Click += new System.EventHandler(this.BtnCalendar_Click);
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(226, 2);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(72, 20);
            this.btnSave.TabIndex = 3;
            this.btnSave.Text = "Save";
            this.btnSave.Visible = false;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // ControllingNavigationUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCalendar);
            this.Controls.Add(this.btnClock);
            this.Controls.Add(this.btnSchedules);
            this.Name = "ControllingNavigationUC";
            this.Size = new System.Drawing.Size(320, 25);
            this.ParentChanged += new System.EventHandler(this.ControllingNavigationUC_ParentChanged);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button btnSchedules;
        private System.Windows.Forms.Button btnClock;
        private System.Windows.Forms.Button btnCalendar;
        private System.Windows.Forms.Button btnSave;
    }
}
