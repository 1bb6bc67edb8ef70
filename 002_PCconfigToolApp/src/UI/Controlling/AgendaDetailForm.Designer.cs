namespace PCconfigToolApp.UI.Controlling
{
	using System;
	
	public partial class AgendaDetailForm : PCconfigToolApp.UI.Base.PCconfigToolBaseForm
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblAgenda;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkMon;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkTue;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkWed;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkThu;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkFri;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkSat;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox chkSun;
		private System.Windows.Forms.Button btnOK;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgBehaviors;
		private System.Windows.Forms.BindingSource bindingSourceBehaviors;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.Button btnDelete;
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblAgenda = new System.Windows.Forms.Label();
			this.chkMon = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkTue = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkWed = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkThu = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkFri = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkSat = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.chkSun = new PCconfigToolApp.UI.Base.PCconfigToolBaseCheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.bindingSourceBehaviors = new System.Windows.Forms.BindingSource(this.components);
			this.dgBehaviors = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.btnDelete = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.bindingSourceBehaviors)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dgBehaviors)).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.Location = new System.Drawing.Point(388, 470);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(60, 20);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
			// 
			// lblAgenda
			// 
			this.lblAgenda.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblAgenda.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			this.lblAgenda.Location = new System.Drawing.Point(120, 162);
			this.lblAgenda.Name = "lblAgenda";
			this.lblAgenda.Size = new System.Drawing.Size(315, 20);
			this.lblAgenda.TabIndex = 9;
			this.lblAgenda.Text = "Agenda";
			this.lblAgenda.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// chkMon
			// 
			this.chkMon.Location = new System.Drawing.Point(20, 24);
			this.chkMon.Name = "chkMon";
			this.chkMon.Size = new System.Drawing.Size(55, 20);
			this.chkMon.TabIndex = 1;
			this.chkMon.Text = "Mon";
			// 
			// chkTue
			// 
			this.chkTue.Location = new System.Drawing.Point(20, 51);
			this.chkTue.Name = "chkTue";
			this.chkTue.Size = new System.Drawing.Size(55, 20);
			this.chkTue.TabIndex = 2;
			this.chkTue.Text = "Tue";
			// 
			// chkWed
			// 
			this.chkWed.Location = new System.Drawing.Point(20, 78);
			this.chkWed.Name = "chkWed";
			this.chkWed.Size = new System.Drawing.Size(55, 20);
			this.chkWed.TabIndex = 3;
			this.chkWed.Text = "Wed";
			// 
			// chkThu
			// 
			this.chkThu.Location = new System.Drawing.Point(20, 105);
			this.chkThu.Name = "chkThu";
			this.chkThu.Size = new System.Drawing.Size(55, 20);
			this.chkThu.TabIndex = 4;
			this.chkThu.Text = "Thu";
			// 
			// chkFri
			// 
			this.chkFri.Location = new System.Drawing.Point(20, 132);
			this.chkFri.Name = "chkFri";
			this.chkFri.Size = new System.Drawing.Size(55, 20);
			this.chkFri.TabIndex = 5;
			this.chkFri.Text = "Fri";
			// 
			// chkSat
			// 
			this.chkSat.Location = new System.Drawing.Point(20, 160);
			this.chkSat.Name = "chkSat";
			this.chkSat.Size = new System.Drawing.Size(55, 20);
			this.chkSat.TabIndex = 6;
			this.chkSat.Text = "Sat";
			// 
			// chkSun
			// 
			this.chkSun.Location = new System.Drawing.Point(20, 186);
			this.chkSun.Name = "chkSun";
			this.chkSun.Size = new System.Drawing.Size(55, 20);
			this.chkSun.TabIndex = 7;
			this.chkSun.Text = "Sun";
			// 
			// btnOK
			// 
			this.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnOK.Location = new System.Drawing.Point(256, 470);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(60, 20);
			this.btnOK.TabIndex = 0;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.BtnOK_Click);
			// 
			// dgBehaviors
			// 
			this.dgBehaviors.AllowNavigation = false;
			this.dgBehaviors.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
			this.dgBehaviors.BackgroundColor = System.Drawing.Color.SteelBlue;
			this.dgBehaviors.CaptionVisible = false;
			this.dgBehaviors.DataMember = "";
			this.dgBehaviors.DataSource = this.bindingSourceBehaviors;
			this.dgBehaviors.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
			this.dgBehaviors.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dgBehaviors.Location = new System.Drawing.Point(6, 3);
			this.dgBehaviors.Name = "dgBehaviors";
			this.dgBehaviors.ReadOnly = true;
			this.dgBehaviors.Size = new System.Drawing.Size(350, 221);
			this.dgBehaviors.TabIndex = 0;
			this.dgBehaviors.Resize += new System.EventHandler(this.dgBehaviors_Resize);
			this.dgBehaviors.DoubleClick += new System.EventHandler(this.dgBehaviors_DoubleClick);
			// 
			// splitContainer1
			// 
			this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
			this.splitContainer1.Location = new System.Drawing.Point(91, 221);
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.dgBehaviors);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.chkMon);
			this.splitContainer1.Panel2.Controls.Add(this.chkThu);
			this.splitContainer1.Panel2.Controls.Add(this.chkFri);
			this.splitContainer1.Panel2.Controls.Add(this.chkSat);
			this.splitContainer1.Panel2.Controls.Add(this.chkTue);
			this.splitContainer1.Panel2.Controls.Add(this.chkSun);
			this.splitContainer1.Panel2.Controls.Add(this.chkWed);
			this.splitContainer1.Size = new System.Drawing.Size(441, 227);
			this.splitContainer1.SplitterDistance = 358;
			this.splitContainer1.TabIndex = 10;
			// 
			// btnDelete
			// 
			this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnDelete.Location = new System.Drawing.Point(322, 470);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(60, 20);
			this.btnDelete.TabIndex = 1;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// AgendaDetailForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(578, 514);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.lblAgenda);
			this.Controls.Add(this.splitContainer1);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AgendaDetailForm";
			this.ShowIcon = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "";
			this.Load += new System.EventHandler(this.AgendaDetailForm_Load);
			this.Activated += new System.EventHandler(this.AgendaDetailForm_Activated);
			this.Controls.SetChildIndex(this.btnOK, 0);
			this.Controls.SetChildIndex(this.btnCancel, 0);
			this.Controls.SetChildIndex(this.splitContainer1, 0);
			this.Controls.SetChildIndex(this.lblAgenda, 0);
			this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			this.Controls.SetChildIndex(this.btnDelete, 0);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.bindingSourceBehaviors)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dgBehaviors)).EndInit();
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
