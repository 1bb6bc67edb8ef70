namespace PCconfigToolApp.UI
{
    partial class ExportProjectSystemCheckForm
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
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.bindingSourceValidationErrors = new System.Windows.Forms.BindingSource(this.components);
            this.lblExportingProject = new System.Windows.Forms.Label();
            this.lblProjectName = new System.Windows.Forms.Label();
            this.dgValidationErrorsList = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnContinue = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.lblWarning = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceValidationErrors)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgValidationErrorsList)).BeginInit();
            this.SuspendLayout();
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.Size = new System.Drawing.Size(603, 89);
            // 
            // lblExportingProject
            // 
            this.lblExportingProject.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblExportingProject.Location = new System.Drawing.Point(33, 2);
            this.lblExportingProject.Name = "lblExportingProject";
            this.lblExportingProject.Size = new System.Drawing.Size(265, 14);
            this.lblExportingProject.TabIndex = 10;
            this.lblExportingProject.Text = "Export project system check errors";
            this.lblExportingProject.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblProjectName
            // 
            this.lblProjectName.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblProjectName.Location = new System.Drawing.Point(33, 17);
            this.lblProjectName.Name = "lblProjectName";
            this.lblProjectName.Size = new System.Drawing.Size(265, 14);
            this.lblProjectName.TabIndex = 9;
            this.lblProjectName.Text = "Project";
            this.lblProjectName.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // dgValidationErrorsList
            // 
            this.dgValidationErrorsList.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgValidationErrorsList.DataMember = "";
            this.dgValidationErrorsList.DataSource = this.bindingSourceValidationErrors;
            this.dgValidationErrorsList.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgValidationErrorsList.Location = new System.Drawing.Point(139, 250);
            this.dgValidationErrorsList.Name = "dgValidationErrorsList";
            this.dgValidationErrorsList.Size = new System.Drawing.Size(300, 172);
            this.dgValidationErrorsList.TabIndex = 0;
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(348, 429);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(65, 20);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnContinue
            // 
            this.btnContinue.Location = new System.Drawing.Point(277, 429);
            this.btnContinue.Name = "btnContinue";
            this.btnContinue.Size = new System.Drawing.Size(65, 20);
            this.btnContinue.TabIndex = 1;
            this.btnContinue.Text = "Continue";
            this.btnContinue.Click += new System.EventHandler(this.btnContinue_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(165, 221);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(240, 17);
            this.label1.TabIndex = 11;
            this.label1.Text = "System check encountered errors";
            // 
            // lblWarning
            // 
            this.lblWarning.AutoSize = true;
            this.lblWarning.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWarning.Location = new System.Drawing.Point(136, 194);
            this.lblWarning.Name = "lblWarning";
            this.lblWarning.Size = new System.Drawing.Size(362, 16);
            this.lblWarning.TabIndex = 12;
            this.lblWarning.Text = "This process might take several minutes. Please wait...";
            this.lblWarning.Visible = false;
            // 
            // ExportProjectSystemCheckForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(603, 558);
            this.ControlBox = false;
            this.Controls.Add(this.lblProjectName);
            this.Controls.Add(this.lblExportingProject);
            this.Controls.Add(this.btnContinue);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblWarning);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.dgValidationErrorsList);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExportProjectSystemCheckForm";
            this.Text = "ExportProjectSystemCheckForm";
            this.Load += new System.EventHandler(this.ExportProjectSystemCheckForm_Load);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ExportProjectSystemCheckForm_Closing);
            this.Controls.SetChildIndex(this.dgValidationErrorsList, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblWarning, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.btnContinue, 0);
            this.Controls.SetChildIndex(this.lblExportingProject, 0);
            this.Controls.SetChildIndex(this.lblProjectName, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceValidationErrors)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgValidationErrorsList)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblExportingProject;
        private System.Windows.Forms.Label lblProjectName;
        private System.Windows.Forms.BindingSource bindingSourceValidationErrors;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnContinue;
        private Base.PCconfigToolBaseDataGrid dgValidationErrorsList;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblWarning;
    }
}
