namespace PCconfigToolApp.UI.Configuring
{
    partial class AI_DS_AddForm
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
            this.lblAddInput = new System.Windows.Forms.Label();
            this.lblNodeId = new System.Windows.Forms.Label();
            this.domainUpDownNodeId = new System.Windows.Forms.DomainUpDown();
            this.lblSize = new System.Windows.Forms.Label();
            this.domainUpDownSize = new System.Windows.Forms.DomainUpDown();
            this.rbAIBoard = new System.Windows.Forms.RadioButton();
            this.rbDigitalSwitch = new System.Windows.Forms.RadioButton();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // lblAddInput
            // 
            this.lblAddInput.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAddInput.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblAddInput.Location = new System.Drawing.Point(120, 117);
            this.lblAddInput.Name = "lblAddInput";
            this.lblAddInput.Size = new System.Drawing.Size(320, 20);
            this.lblAddInput.TabIndex = 9;
            this.lblAddInput.Text = "Add Input";
            this.lblAddInput.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // lblNodeId
            // 
            this.lblNodeId.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblNodeId.Location = new System.Drawing.Point(150, 172);
            this.lblNodeId.Name = "lblNodeId";
            this.lblNodeId.Size = new System.Drawing.Size(120, 20);
            this.lblNodeId.TabIndex = 10;
            this.lblNodeId.Text = "LumaCAN Node ID:";
            // 
            // domainUpDownNodeId
            // 
            this.domainUpDownNodeId.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownNodeId.Location = new System.Drawing.Point(280, 170);
            this.domainUpDownNodeId.Name = "domainUpDownNodeId";
            this.domainUpDownNodeId.ReadOnly = true;
            this.domainUpDownNodeId.Size = new System.Drawing.Size(100, 20);
            this.domainUpDownNodeId.TabIndex = 0;
            // 
            // lblSize
            // 
            this.lblSize.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSize.Location = new System.Drawing.Point(150, 204);
            this.lblSize.Name = "lblSize";
            this.lblSize.Size = new System.Drawing.Size(120, 20);
            this.lblSize.TabIndex = 11;
            this.lblSize.Text = "Ports/Buttons:";
            // 
            // domainUpDownSize
            // 
            this.domainUpDownSize.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownSize.Location = new System.Drawing.Point(280, 202);
            this.domainUpDownSize.Name = "domainUpDownSize";
            this.domainUpDownSize.ReadOnly = true;
            this.domainUpDownSize.Size = new System.Drawing.Size(100, 20);
            this.domainUpDownSize.TabIndex = 1;
            // 
            // rbAIBoard
            // 
            this.rbAIBoard.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.rbAIBoard.Checked = true;
            this.rbAIBoard.Location = new System.Drawing.Point(150, 145);
            this.rbAIBoard.Name = "rbAIBoard";
            this.rbAIBoard.Size = new System.Drawing.Size(110, 20);
            this.rbAIBoard.TabIndex = 5;
            this.rbAIBoard.TabStop = true;
            this.rbAIBoard.Text = "Input Board";
            this.rbAIBoard.CheckedChanged += new System.EventHandler(this.rbAIBoard_CheckedChanged);
            // 
            // rbDigitalSwitch
            // 
            this.rbDigitalSwitch.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.rbDigitalSwitch.Location = new System.Drawing.Point(280, 145);
            this.rbDigitalSwitch.Name = "rbDigitalSwitch";
            this.rbDigitalSwitch.Size = new System.Drawing.Size(110, 20);
            this.rbDigitalSwitch.TabIndex = 6;
            this.rbDigitalSwitch.Text = "Digital Switch";
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(297, 438);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(60, 20);
            this.btnAdd.TabIndex = 3;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.BtnAdd_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(357, 438);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // AI_DS_AddForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.lblAddInput);
            this.Controls.Add(this.lblNodeId);
            this.Controls.Add(this.domainUpDownNodeId);
            this.Controls.Add(this.lblSize);
            this.Controls.Add(this.domainUpDownSize);
            this.Controls.Add(this.rbAIBoard);
            this.Controls.Add(this.rbDigitalSwitch);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AI_DS_AddForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AI_DS_AddForm_Load);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.rbDigitalSwitch, 0);
            this.Controls.SetChildIndex(this.rbAIBoard, 0);
            this.Controls.SetChildIndex(this.domainUpDownSize, 0);
            this.Controls.SetChildIndex(this.lblSize, 0);
            this.Controls.SetChildIndex(this.domainUpDownNodeId, 0);
            this.Controls.SetChildIndex(this.lblNodeId, 0);
            this.Controls.SetChildIndex(this.lblAddInput, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblAddInput;
        private System.Windows.Forms.Label lblNodeId;
        private System.Windows.Forms.DomainUpDown domainUpDownNodeId;
        private System.Windows.Forms.Label lblSize;
        private System.Windows.Forms.DomainUpDown domainUpDownSize;
        private System.Windows.Forms.RadioButton rbAIBoard;
        private System.Windows.Forms.RadioButton rbDigitalSwitch;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnCancel;
    }
}
