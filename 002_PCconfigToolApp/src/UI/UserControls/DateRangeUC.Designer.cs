namespace PCconfigToolApp.UI.UserControls
{
    partial class DateRangeUC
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
            this.lblStartDate = new System.Windows.Forms.Label();
            this.lblEndDate = new System.Windows.Forms.Label();
            this.tbStartDateBoxOne = new System.Windows.Forms.TextBox();
            this.tbStartDateBoxTwo = new System.Windows.Forms.TextBox();
            this.tbEndDateBoxTwo = new System.Windows.Forms.TextBox();
            this.tbEndDateBoxOne = new System.Windows.Forms.TextBox();
            this.tbEndDateBoxThree = new System.Windows.Forms.TextBox();
            this.tbStartDateBoxThree = new System.Windows.Forms.TextBox();
            this.lblSlashOne = new System.Windows.Forms.Label();
            this.lblSlashFour = new System.Windows.Forms.Label();
            this.lblSlashTwo = new System.Windows.Forms.Label();
            this.lblSlashThree = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblStartDate
            // 
            this.lblStartDate.Location = new System.Drawing.Point(0, 6);
            this.lblStartDate.Name = "lblStartDate";
            this.lblStartDate.Size = new System.Drawing.Size(97, 20);
            this.lblStartDate.Text = "Start Date";
            this.lblStartDate.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblEndDate
            // 
            this.lblEndDate.Location = new System.Drawing.Point(0, 42);
            this.lblEndDate.Name = "lblEndDate";
            this.lblEndDate.Size = new System.Drawing.Size(97, 20);
            this.lblEndDate.Text = "End Date";
            this.lblEndDate.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // tbStartDateBoxOne
            // 
            this.tbStartDateBoxOne.Location = new System.Drawing.Point(100, 3);
            this.tbStartDateBoxOne.MaxLength = 2;
            this.tbStartDateBoxOne.Name = "tbStartDateBoxOne";
            this.tbStartDateBoxOne.Size = new System.Drawing.Size(20, 23);
            this.tbStartDateBoxOne.TabIndex = 0;
            // 
            // tbStartDateBoxTwo
            // 
            this.tbStartDateBoxTwo.Location = new System.Drawing.Point(136, 3);
            this.tbStartDateBoxTwo.MaxLength = 2;
            this.tbStartDateBoxTwo.Name = "tbStartDateBoxTwo";
            this.tbStartDateBoxTwo.Size = new System.Drawing.Size(20, 23);
            this.tbStartDateBoxTwo.TabIndex = 1;
            // 
            // tbEndDateBoxTwo
            // 
            this.tbEndDateBoxTwo.Location = new System.Drawing.Point(136, 39);
            this.tbEndDateBoxTwo.MaxLength = 2;
            this.tbEndDateBoxTwo.Name = "tbEndDateBoxTwo";
            this.tbEndDateBoxTwo.Size = new System.Drawing.Size(20, 23);
            this.tbEndDateBoxTwo.TabIndex = 4;
            // 
            // tbEndDateBoxOne
            // 
            this.tbEndDateBoxOne.Location = new System.Drawing.Point(100, 39);
            this.tbEndDateBoxOne.MaxLength = 2;
            this.tbEndDateBoxOne.Name = "tbEndDateBoxOne";
            this.tbEndDateBoxOne.Size = new System.Drawing.Size(20, 23);
            this.tbEndDateBoxOne.TabIndex = 3;
            // 
            // tbEndDateBoxThree
            // 
            this.tbEndDateBoxThree.Location = new System.Drawing.Point(172, 39);
            this.tbEndDateBoxThree.MaxLength = 4;
            this.tbEndDateBoxThree.Name = "tbEndDateBoxThree";
            this.tbEndDateBoxThree.Size = new System.Drawing.Size(40, 23);
            this.tbEndDateBoxThree.TabIndex = 5;
            // 
            // tbStartDateBoxThree
            // 
            this.tbStartDateBoxThree.Location = new System.Drawing.Point(172, 3);
            this.tbStartDateBoxThree.MaxLength = 4;
            this.tbStartDateBoxThree.Name = "tbStartDateBoxThree";
            this.tbStartDateBoxThree.Size = new System.Drawing.Size(40, 23);
            this.tbStartDateBoxThree.TabIndex = 2;
            // 
            // lblSlashOne
            // 
            this.lblSlashOne.Location = new System.Drawing.Point(123, 4);
            this.lblSlashOne.Name = "lblSlashOne";
            this.lblSlashOne.Size = new System.Drawing.Size(10, 20);
            this.lblSlashOne.Text = "/";
            // 
            // lblSlashFour
            // 
            this.lblSlashFour.Location = new System.Drawing.Point(159, 40);
            this.lblSlashFour.Name = "lblSlashFour";
            this.lblSlashFour.Size = new System.Drawing.Size(10, 20);
            this.lblSlashFour.Text = "/";
            // 
            // lblSlashTwo
            // 
            this.lblSlashTwo.Location = new System.Drawing.Point(159, 4);
            this.lblSlashTwo.Name = "lblSlashTwo";
            this.lblSlashTwo.Size = new System.Drawing.Size(10, 20);
            this.lblSlashTwo.Text = "/";
            // 
            // lblSlashThree
            // 
            this.lblSlashThree.Location = new System.Drawing.Point(123, 40);
            this.lblSlashThree.Name = "lblSlashThree";
            this.lblSlashThree.Size = new System.Drawing.Size(10, 20);
            this.lblSlashThree.Text = "/";
            // 
            // DateRangeUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.lblSlashThree);
            this.Controls.Add(this.lblSlashTwo);
            this.Controls.Add(this.lblSlashFour);
            this.Controls.Add(this.lblSlashOne);
            this.Controls.Add(this.tbStartDateBoxThree);
            this.Controls.Add(this.tbEndDateBoxThree);
            this.Controls.Add(this.tbEndDateBoxOne);
            this.Controls.Add(this.tbEndDateBoxTwo);
            this.Controls.Add(this.tbStartDateBoxTwo);
            this.Controls.Add(this.tbStartDateBoxOne);
            this.Controls.Add(this.lblEndDate);
            this.Controls.Add(this.lblStartDate);
            this.Name = "DateRangeUC";
            this.Size = new System.Drawing.Size(225, 65);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblStartDate;
        private System.Windows.Forms.Label lblEndDate;
        private System.Windows.Forms.TextBox tbStartDateBoxOne;
        private System.Windows.Forms.TextBox tbStartDateBoxTwo;
        private System.Windows.Forms.TextBox tbEndDateBoxTwo;
        private System.Windows.Forms.TextBox tbEndDateBoxOne;
        private System.Windows.Forms.TextBox tbEndDateBoxThree;
        private System.Windows.Forms.TextBox tbStartDateBoxThree;
        private System.Windows.Forms.Label lblSlashOne;
        private System.Windows.Forms.Label lblSlashFour;
        private System.Windows.Forms.Label lblSlashTwo;
        private System.Windows.Forms.Label lblSlashThree;
    }
}
