namespace PCconfigToolApp.UI
{
    partial class AvailableAssignedForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AvailableAssignedForm));
            this.leftArrow = new System.Windows.Forms.PictureBox();
            this.lblAssigned = new System.Windows.Forms.Label();
            this.lblAvail = new System.Windows.Forms.Label();
            this.treeViewAssigned = new PCconfigToolApp.UI.Base.PCconfigToolBaseTreeView();
            this.treeViewAvailable = new PCconfigToolApp.UI.Base.PCconfigToolBaseTreeView();
            this.btnDone = new System.Windows.Forms.Button();
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblDirections = new System.Windows.Forms.Label();
            this.lblArea = new System.Windows.Forms.Label();
            this.rightArrow = new System.Windows.Forms.PictureBox();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.lblShiftCntrlDirections = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftArrow)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightArrow)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.SuspendLayout();
            // 
            // leftArrow
            // 
            this.leftArrow.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.leftArrow.Image = ((System.Drawing.Image)(resources.GetObject("leftArrow.Image")));
            this.leftArrow.Location = new System.Drawing.Point(4, 78);
            this.leftArrow.Name = "leftArrow";
            this.leftArrow.Size = new System.Drawing.Size(33, 21);
            this.leftArrow.TabIndex = 12;
            this.leftArrow.TabStop = false;
            this.leftArrow.Click += new System.EventHandler(this.leftArrow_Click);
            // 
            // lblAssigned
            // 
            this.lblAssigned.Location = new System.Drawing.Point(69, 1);
            this.lblAssigned.Name = "lblAssigned";
            this.lblAssigned.Size = new System.Drawing.Size(80, 13);
            this.lblAssigned.TabIndex = 13;
            this.lblAssigned.Text = "Assigned";
            this.lblAssigned.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblAvail
            // 
            this.lblAvail.Location = new System.Drawing.Point(59, 0);
            this.lblAvail.Name = "lblAvail";
            this.lblAvail.Size = new System.Drawing.Size(74, 19);
            this.lblAvail.TabIndex = 14;
            this.lblAvail.Text = "Available";
            this.lblAvail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // treeViewAssigned
            // 
            this.treeViewAssigned.AllowDrop = true;
            this.treeViewAssigned.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.treeViewAssigned.Location = new System.Drawing.Point(3, 17);
            this.treeViewAssigned.Name = "treeViewAssigned";
            this.treeViewAssigned.Size = new System.Drawing.Size(238, 292);
            this.treeViewAssigned.TabIndex = 7;
            this.treeViewAssigned.DoubleClick += new System.EventHandler(this.treeViewAssigned_DoubleClick);
            this.treeViewAssigned.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeViewAssigned_DragDrop);
            this.treeViewAssigned.DragEnter += new System.Windows.Forms.DragEventHandler(this.treeViewAssigned_DragEnter);
            this.treeViewAssigned.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TreeViewAssigned_KeyDown);
            this.treeViewAssigned.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeViewAssigned_ItemDrag);
            // 
            // treeViewAvailable
            // 
            this.treeViewAvailable.AllowDrop = true;
            this.treeViewAvailable.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.treeViewAvailable.Location = new System.Drawing.Point(3, 17);
            this.treeViewAvailable.Name = "treeViewAvailable";
            this.treeViewAvailable.Size = new System.Drawing.Size(238, 292);
            this.treeViewAvailable.TabIndex = 4;
            this.treeViewAvailable.DoubleClick += new System.EventHandler(this.treeViewAvailable_DoubleClick);
            this.treeViewAvailable.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeViewAvailable_DragDrop);
            this.treeViewAvailable.DragEnter += new System.Windows.Forms.DragEventHandler(this.treeViewAvailable_DragEnter);
            this.treeViewAvailable.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TreeViewAvailable_KeyDown);
            this.treeViewAvailable.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeViewAvailable_ItemDrag);
            // 
            // btnDone
            // 
            this.btnDone.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDone.Location = new System.Drawing.Point(486, 489);
            this.btnDone.Name = "btnDone";
            this.btnDone.Size = new System.Drawing.Size(60, 20);
            this.btnDone.TabIndex = 9;
            this.btnDone.Text = "Done";
            this.btnDone.Click += new System.EventHandler(this.BtnDone_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblTitle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblTitle.Location = new System.Drawing.Point(159, 92);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(288, 26);
            this.lblTitle.TabIndex = 11;
            this.lblTitle.Text = "Assign / Unassign";
            this.lblTitle.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblDirections
            // 
            this.lblDirections.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDirections.Location = new System.Drawing.Point(48, 493);
            this.lblDirections.Name = "lblDirections";
            this.lblDirections.Size = new System.Drawing.Size(428, 20);
            this.lblDirections.TabIndex = 10;
            this.lblDirections.Text = "Double click to edit/test selected item";
            this.lblDirections.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.lblDirections.Visible = false;
            // 
            // lblArea
            // 
            this.lblArea.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.lblArea.Location = new System.Drawing.Point(12, 118);
            this.lblArea.Name = "lblArea";
            this.lblArea.Size = new System.Drawing.Size(288, 16);
            this.lblArea.TabIndex = 9;
            this.lblArea.Text = "Area: ";
            this.lblArea.Visible = false;
            // 
            // rightArrow
            // 
            this.rightArrow.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.rightArrow.Image = ((System.Drawing.Image)(resources.GetObject("rightArrow.Image")));
            this.rightArrow.Location = new System.Drawing.Point(4, 105);
            this.rightArrow.Name = "rightArrow";
            this.rightArrow.Size = new System.Drawing.Size(33, 21);
            this.rightArrow.TabIndex = 15;
            this.rightArrow.TabStop = false;
            this.rightArrow.Click += new System.EventHandler(this.rightArrow_Click);
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(15, 178);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.treeViewAvailable);
            this.splitContainer1.Panel1.Controls.Add(this.lblAvail);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer1.Size = new System.Drawing.Size(531, 312);
            this.splitContainer1.SplitterDistance = 239;
            this.splitContainer1.TabIndex = 16;
            this.splitContainer1.TabStop = false;
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Location = new System.Drawing.Point(0, 0);
            this.splitContainer2.Name = "splitContainer2";
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.lblShiftCntrlDirections);
            this.splitContainer2.Panel1.Controls.Add(this.leftArrow);
            this.splitContainer2.Panel1.Controls.Add(this.rightArrow);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.treeViewAssigned);
            this.splitContainer2.Panel2.Controls.Add(this.lblAssigned);
            this.splitContainer2.Size = new System.Drawing.Size(288, 312);
            this.splitContainer2.SplitterDistance = 36;
            this.splitContainer2.TabIndex = 0;
            this.splitContainer2.TabStop = false;
            // 
            // lblShiftCntrlDirections
            // 
            this.lblShiftCntrlDirections.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblShiftCntrlDirections.Location = new System.Drawing.Point(3, 138);
            this.lblShiftCntrlDirections.Margin = new System.Windows.Forms.Padding(0);
            this.lblShiftCntrlDirections.Name = "lblShiftCntrlDirections";
            this.lblShiftCntrlDirections.Size = new System.Drawing.Size(36, 96);
            this.lblShiftCntrlDirections.TabIndex = 17;
            this.lblShiftCntrlDirections.Text = "Use Shift or Ctrl key for multi select";
            this.lblShiftCntrlDirections.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // AvailableAssignedForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.lblArea);
            this.Controls.Add(this.btnDone);
            this.Controls.Add(this.lblDirections);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AvailableAssignedForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Controls.SetChildIndex(this.lblDirections, 0);
            this.Controls.SetChildIndex(this.btnDone, 0);
            this.Controls.SetChildIndex(this.lblArea, 0);
            this.Controls.SetChildIndex(this.lblTitle, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            this.Controls.SetChildIndex(this.splitContainer1, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.leftArrow)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.rightArrow)).EndInit();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.PictureBox leftArrow;
        private System.Windows.Forms.Label lblAssigned;
        private System.Windows.Forms.Label lblAvail;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTreeView treeViewAssigned;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseTreeView treeViewAvailable;
        private System.Windows.Forms.Button btnDone;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.Label lblDirections;
        private System.Windows.Forms.Label lblArea;
        private System.Windows.Forms.PictureBox rightArrow;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.Label lblShiftCntrlDirections;
    }
}
