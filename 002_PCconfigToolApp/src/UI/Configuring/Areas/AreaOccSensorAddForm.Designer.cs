namespace PCconfigToolApp.UI.Configuring.Areas
{
    partial class AreaOccSensorAddForm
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
            this.bindingSourceOccSensors = new System.Windows.Forms.BindingSource(this.components);
            this.dgOccSensors = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
            this.lblAddOccSensor = new System.Windows.Forms.Label();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceOccSensors)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgOccSensors)).BeginInit();
            this.SuspendLayout();
            // 
            // dgOccSensors
            // 
            this.dgOccSensors.AllowNavigation = false;
            this.dgOccSensors.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgOccSensors.BackgroundColor = System.Drawing.Color.SteelBlue;
            this.dgOccSensors.CaptionVisible = false;
            this.dgOccSensors.DataMember = "";
            this.dgOccSensors.DataSource = this.bindingSourceOccSensors;
            this.dgOccSensors.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgOccSensors.Location = new System.Drawing.Point(104, 178);
            this.dgOccSensors.Name = "dgOccSensors";
            this.dgOccSensors.ReadOnly = true;
            this.dgOccSensors.Size = new System.Drawing.Size(353, 240);
            this.dgOccSensors.TabIndex = 0;
            this.dgOccSensors.DoubleClick += new System.EventHandler(this.dgOccSensors_DoubleClick);
            this.dgOccSensors.Resize += new System.EventHandler(this.dgOccSensors_Resize);
            // 
            // lblAddOccSensor
            // 
            this.lblAddOccSensor.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAddOccSensor.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblAddOccSensor.Location = new System.Drawing.Point(120, 117);
            this.lblAddOccSensor.Name = "lblAddOccSensor";
            this.lblAddOccSensor.Size = new System.Drawing.Size(320, 20);
            this.lblAddOccSensor.TabIndex = 9;
            this.lblAddOccSensor.Text = "Add Occupancy Sensor to Area";
            this.lblAddOccSensor.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnAdd.Location = new System.Drawing.Point(297, 438);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(60, 20);
            this.btnAdd.TabIndex = 1;
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new System.EventHandler(this.dgOccSensors_DoubleClick);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnCancel.Location = new System.Drawing.Point(357, 438);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.BtnCancel_Click);
            // 
            // AreaOccSensorAddForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.lblAddOccSensor);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.dgOccSensors);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AreaOccSensorAddForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AreaOccSensorAddForm_Load);
            this.Controls.SetChildIndex(this.dgOccSensors, 0);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.lblAddOccSensor, 0);
            this.Controls.SetChildIndex(this.btnAdd, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSourceOccSensors)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgOccSensors)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.BindingSource bindingSourceOccSensors;
        private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgOccSensors;
        private System.Windows.Forms.Label lblAddOccSensor;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Button btnCancel;
    }
}
