namespace PCconfigToolApp.UI.Controlling
{
    partial class CalendarQuickFillForm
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.bindingSourceQuickFills = new System.Windows.Forms.BindingSource(this.components);
            this.lblQuickFillType = new System.Windows.Forms.Label();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.pnlDateRange = new System.Windows.Forms.Panel();
            this.btnCancelRange = new System.Windows.Forms.Button();
            this.btnOkRange = new System.Windows.Forms.Button();
            this.dateRangeUCRange = new PCconfigToolApp.UI.UserControls.DateRangeUC();
            this.pnlRelativeDate = new System.Windows.Forms.Panel();
            this.baseCheckBoxDateRange = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
            this.dateRangeUCRelative = new PCconfigToolApp.UI.UserControls.DateRangeUC();
            this.domainUpDownMonthOrYear = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownWeekday = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownWeekOrday = new System.Windows.Forms.DomainUpDown();
            this.lblOfThe = new System.Windows.Forms.Label();
            this.lblThe = new System.Windows.Forms.Label();
            this.lblQuickFillDetails = new System.Windows.Forms.Label();
            this.domainUpDownQuickFillType = new System.Windows.Forms.DomainUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceQuickFills)).BeginInit();
            this.pnlDateRange.SuspendLayout();
            this.pnlRelativeDate.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblQuickFillType
            // 
            this.lblQuickFillType.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblQuickFillType.Location = new System.Drawing.Point(170, 206);
            this.lblQuickFillType.Name = "lblQuickFillType";
            this.lblQuickFillType.Size = new System.Drawing.Size(50, 20);
            this.lblQuickFillType.TabIndex = 12;
            this.lblQuickFillType.Text = "Type";
            // 
            // btnOk
            // 
            this.btnOk.Location = new System.Drawing.Point(145, 155);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(60, 20);
            this.btnOk.TabIndex = 5;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new System.EventHandler(this.BtnUpdate_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(205, 155);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // pnlDateRange
            // 
            this.pnlDateRange.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.pnlDateRange.Controls.Add(this.btnCancelRange);
            this.pnlDateRange.Controls.Add(this.btnOkRange);
            this.pnlDateRange.Controls.Add(this.dateRangeUCRange);
            this.pnlDateRange.Location = new System.Drawing.Point(168, 241);
            this.pnlDateRange.Name = "pnlDateRange";
            this.pnlDateRange.Size = new System.Drawing.Size(270, 178);
            this.pnlDateRange.TabIndex = 11;
            // 
            // btnCancelRange
            // 
            this.btnCancelRange.Location = new System.Drawing.Point(205, 155);
            this.btnCancelRange.Name = "btnCancelRange";
            this.btnCancelRange.Size = new System.Drawing.Size(60, 20);
            this.btnCancelRange.TabIndex = 3;
            this.btnCancelRange.Text = "Cancel";
            this.btnCancelRange.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // btnOkRange
            // 
            this.btnOkRange.Location = new System.Drawing.Point(145, 155);
            this.btnOkRange.Name = "btnOkRange";
            this.btnOkRange.Size = new System.Drawing.Size(60, 20);
            this.btnOkRange.TabIndex = 2;
            this.btnOkRange.Text = "OK";
            this.btnOkRange.Click += new System.EventHandler(this.BtnUpdate_Click);
            // 
            // dateRangeUCRange
            // 
            this.dateRangeUCRange.BackColor = System.Drawing.Color.FromArgb(202, 225, 255);
            this.dateRangeUCRange.Location = new System.Drawing.Point(23, 39);
            this.dateRangeUCRange.Name = "dateRangeUCRange";
            this.dateRangeUCRange.Size = new System.Drawing.Size(225, 65);
            this.dateRangeUCRange.TabIndex = 0;
            // 
            // pnlRelativeDate
            // 
            this.pnlRelativeDate.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.pnlRelativeDate.Controls.Add(this.baseCheckBoxDateRange);
            this.pnlRelativeDate.Controls.Add(this.dateRangeUCRelative);
            this.pnlRelativeDate.Controls.Add(this.domainUpDownMonthOrYear);
            this.pnlRelativeDate.Controls.Add(this.btnCancel);
            this.pnlRelativeDate.Controls.Add(this.domainUpDownWeekday);
            this.pnlRelativeDate.Controls.Add(this.btnOk);
            this.pnlRelativeDate.Controls.Add(this.domainUpDownWeekOrday);
            this.pnlRelativeDate.Controls.Add(this.lblOfThe);
            this.pnlRelativeDate.Controls.Add(this.lblThe);
            this.pnlRelativeDate.Location = new System.Drawing.Point(173, 241);
            this.pnlRelativeDate.Name = "pnlRelativeDate";
            this.pnlRelativeDate.Size = new System.Drawing.Size(270, 178);
            this.pnlRelativeDate.TabIndex = 10;
            // 
            // baseCheckBoxDateRange
            // 
            this.baseCheckBoxDateRange.Location = new System.Drawing.Point(23, 52);
            this.baseCheckBoxDateRange.Name = "baseCheckBoxDateRange";
            this.baseCheckBoxDateRange.Size = new System.Drawing.Size(225, 20);
            this.baseCheckBoxDateRange.TabIndex = 3;
            this.baseCheckBoxDateRange.Text = "Date Range";
            this.baseCheckBoxDateRange.CheckStateChanged += new System.EventHandler(this.baseCheckBoxDateRange_CheckStateChanged);
            // 
            // dateRangeUCRelative
            // 
            this.dateRangeUCRelative.BackColor = System.Drawing.Color.FromArgb(202, 225, 255);
            this.dateRangeUCRelative.Enabled = false;
            this.dateRangeUCRelative.Location = new System.Drawing.Point(23, 78);
            this.dateRangeUCRelative.Name = "dateRangeUCRelative";
            this.dateRangeUCRelative.Size = new System.Drawing.Size(225, 65);
            this.dateRangeUCRelative.TabIndex = 4;
            // 
            // domainUpDownMonthOrYear
            // 
            this.domainUpDownMonthOrYear.Location = new System.Drawing.Point(205, 9);
            this.domainUpDownMonthOrYear.Name = "domainUpDownMonthOrYear";
            this.domainUpDownMonthOrYear.ReadOnly = true;
            this.domainUpDownMonthOrYear.Size = new System.Drawing.Size(61, 20);
            this.domainUpDownMonthOrYear.TabIndex = 2;
            this.domainUpDownMonthOrYear.Text = "Month";
            // 
            // domainUpDownWeekday
            // 
            this.domainUpDownWeekday.Location = new System.Drawing.Point(109, 9);
            this.domainUpDownWeekday.Name = "domainUpDownWeekday";
            this.domainUpDownWeekday.ReadOnly = true;
            this.domainUpDownWeekday.Size = new System.Drawing.Size(61, 20);
            this.domainUpDownWeekday.TabIndex = 1;
            this.domainUpDownWeekday.Text = "Mon";
            // 
            // domainUpDownWeekOrday
            // 
            this.domainUpDownWeekOrday.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownWeekOrday.Location = new System.Drawing.Point(40, 9);
            this.domainUpDownWeekOrday.Name = "domainUpDownWeekOrday";
            this.domainUpDownWeekOrday.ReadOnly = true;
            this.domainUpDownWeekOrday.Size = new System.Drawing.Size(61, 20);
            this.domainUpDownWeekOrday.TabIndex = 0;
            this.domainUpDownWeekOrday.Text = "1st";
            this.domainUpDownWeekOrday.SelectedItemChanged += new System.EventHandler(this.DomainUpDownWeekOrday_SelectedItemChanged);
            // 
            // lblOfThe
            // 
            this.lblOfThe.Location = new System.Drawing.Point(178, 13);
            this.lblOfThe.Name = "lblOfThe";
            this.lblOfThe.Size = new System.Drawing.Size(19, 20);
            this.lblOfThe.TabIndex = 7;
            this.lblOfThe.Text = "of";
            this.lblOfThe.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblThe
            // 
            this.lblThe.Location = new System.Drawing.Point(4, 13);
            this.lblThe.Name = "lblThe";
            this.lblThe.Size = new System.Drawing.Size(28, 20);
            this.lblThe.TabIndex = 8;
            this.lblThe.Text = "The";
            this.lblThe.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblQuickFillDetails
            // 
            this.lblQuickFillDetails.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblQuickFillDetails.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblQuickFillDetails.Location = new System.Drawing.Point(155, 118);
            this.lblQuickFillDetails.Name = "lblQuickFillDetails";
            this.lblQuickFillDetails.Size = new System.Drawing.Size(270, 20);
            this.lblQuickFillDetails.TabIndex = 9;
            this.lblQuickFillDetails.Text = "Quick Fill Details";
            this.lblQuickFillDetails.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // domainUpDownQuickFillType
            // 
            this.domainUpDownQuickFillType.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownQuickFillType.Location = new System.Drawing.Point(226, 203);
            this.domainUpDownQuickFillType.Name = "domainUpDownQuickFillType";
            this.domainUpDownQuickFillType.ReadOnly = true;
            this.domainUpDownQuickFillType.Size = new System.Drawing.Size(149, 20);
            this.domainUpDownQuickFillType.TabIndex = 0;
            this.domainUpDownQuickFillType.SelectedItemChanged += new System.EventHandler(this.DomainUpDownQuickFillType_SelectedItemChanged);
            // 
            // CalendarQuickFillForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblQuickFillDetails);
            this.Controls.Add(this.domainUpDownQuickFillType);
            this.Controls.Add(this.pnlRelativeDate);
            this.Controls.Add(this.lblQuickFillType);
            this.Controls.Add(this.pnlDateRange);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CalendarQuickFillForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.CalendarQuickFillForm_Load);
            this.Controls.SetChildIndex(this.pnlDateRange, 0);
            this.Controls.SetChildIndex(this.lblQuickFillType, 0);
            this.Controls.SetChildIndex(this.pnlRelativeDate, 0);
            this.Controls.SetChildIndex(this.domainUpDownQuickFillType, 0);
            this.Controls.SetChildIndex(this.lblQuickFillDetails, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceQuickFills)).EndInit();
            this.pnlDateRange.ResumeLayout(false);
            this.pnlRelativeDate.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.BindingSource bindingSourceQuickFills;
        private System.Windows.Forms.Label lblQuickFillType;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Panel pnlDateRange;
        private System.Windows.Forms.Panel pnlRelativeDate;
        private System.Windows.Forms.Label lblOfThe;
        private System.Windows.Forms.Label lblThe;
        private System.Windows.Forms.Label lblQuickFillDetails;
        private System.Windows.Forms.DomainUpDown domainUpDownQuickFillType;
        private System.Windows.Forms.DomainUpDown domainUpDownWeekOrday;
        private System.Windows.Forms.DomainUpDown domainUpDownMonthOrYear;
        private System.Windows.Forms.DomainUpDown domainUpDownWeekday;
        private System.Windows.Forms.Button btnCancelRange;
        private System.Windows.Forms.Button btnOkRange;
        private PCconfigToolApp.UI.UserControls.DateRangeUC dateRangeUCRelative;
        private PCconfigToolApp.UI.UserControls.DateRangeUC dateRangeUCRange;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox baseCheckBoxDateRange;
    }
}
