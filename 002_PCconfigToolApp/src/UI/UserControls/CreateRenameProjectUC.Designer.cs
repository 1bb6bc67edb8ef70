using System.Windows.Forms;

namespace PCconfigToolApp.UI.UserControls
{
    public partial class CreateRenameProjectUC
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
            this.lblProjectToCopy = new System.Windows.Forms.Label();
            this.lblProjectName = new System.Windows.Forms.Label();
            this.txtProjName = new PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox();
            this.rbLumaCAN2 = new System.Windows.Forms.RadioButton();
            this.rbLumaCAN3 = new System.Windows.Forms.RadioButton();
            this.btnCreate = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblProjectToCopy
            // 
            this.lblProjectToCopy.Location = new System.Drawing.Point(10, 6);
            this.lblProjectToCopy.Name = "lblProjectToCopy";
            this.lblProjectToCopy.Size = new System.Drawing.Size(387, 20);
            this.lblProjectToCopy.TabIndex = 0;
            this.lblProjectToCopy.Text = "Copy Project";
            this.lblProjectToCopy.Visible = false;
            // 
            // lblProjectName
            // 
            this.lblProjectName.Location = new System.Drawing.Point(10, 34);
            this.lblProjectName.Name = "lblProjectName";
            this.lblProjectName.Size = new System.Drawing.Size(90, 20);
            this.lblProjectName.TabIndex = 1;
            this.lblProjectName.Text = "Project Name";
            // 
            // txtProjName
            // 
            this.txtProjName.Location = new System.Drawing.Point(104, 32);
            this.txtProjName.Name = "txtProjName";
            this.txtProjName.NumericEntryOnly = false;
            this.txtProjName.Size = new System.Drawing.Size(290, 20);
            this.txtProjName.TabIndex = 2;
            // 
            // rbLumaCAN2
            // 
            this.rbLumaCAN2.Location = new System.Drawing.Point(104, 60);
            this.rbLumaCAN2.Name = "rbLumaCAN2";
            this.rbLumaCAN2.Size = new System.Drawing.Size(90, 20);
            this.rbLumaCAN2.TabIndex = 3;
            this.rbLumaCAN2.Text = "LumaCAN 2";
            // 
            // rbLumaCAN3
            // 
            this.rbLumaCAN3.Checked = true;
            this.rbLumaCAN3.Location = new System.Drawing.Point(200, 60);
            this.rbLumaCAN3.Name = "rbLumaCAN3";
            this.rbLumaCAN3.Size = new System.Drawing.Size(90, 20);
            this.rbLumaCAN3.TabIndex = 4;
            this.rbLumaCAN3.TabStop = true;
            this.rbLumaCAN3.Text = "LumaCAN 3";
            // 
            // btnCreate
            // 
            this.btnCreate.Location = new System.Drawing.Point(134, 94);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new System.Drawing.Size(65, 20);
            this.btnCreate.TabIndex = 5;
            this.btnCreate.Text = "Create";
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(208, 94);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(65, 20);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            // 
            // CreateRenameProjectUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.lblProjectToCopy);
            this.Controls.Add(this.lblProjectName);
            this.Controls.Add(this.txtProjName);
            this.Controls.Add(this.rbLumaCAN2);
            this.Controls.Add(this.rbLumaCAN3);
            this.Controls.Add(this.btnCreate);
            this.Controls.Add(this.btnCancel);
            this.Name = "CreateRenameProjectUC";
            this.Size = new System.Drawing.Size(407, 124);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public Label lblProjectToCopy;
        public Label lblProjectName;
        public PCconfigToolApp.UI.Base.PCconfigToolBaseTextBox txtProjName;
        public RadioButton rbLumaCAN2;
        public RadioButton rbLumaCAN3;
        public Button btnCreate;
        public Button btnCancel;
    }
}
