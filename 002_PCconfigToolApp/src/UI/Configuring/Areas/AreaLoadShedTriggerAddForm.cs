/*
 * Lets the user pick one available load shed trigger and assign it to
 * ConfigurationMgr.CurrentArea. On Load, LoadShedTrigger.GetAvailableLoadShedTriggers fills the
 * grid through a binding source. The Add button and a grid double-click share one handler, which
 * assigns the current row's trigger inside an indeterminate progress call and then closes the
 * form.
 */
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Configuring.Areas
{
	public class AreaLoadShedTriggerAddForm : PCconfigToolBaseForm
	{
		private IContainer components = null;

		private Base.PCconfigToolBaseDataGrid dgLoadShedTriggers;

		private Button btnCancel;

		private Label lblAddLoadShedTrigger;

		private BindingSource bindingSourceLoadShedTriggers;

		private Button btnAdd;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.bindingSourceLoadShedTriggers = new System.Windows.Forms.BindingSource(this.components);
			this.dgLoadShedTriggers = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblAddLoadShedTrigger = new System.Windows.Forms.Label();
			this.btnAdd = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)this.pictureBoxLogo).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.bindingSourceLoadShedTriggers).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.dgLoadShedTriggers).BeginInit();
			base.SuspendLayout();
			this.dgLoadShedTriggers.AllowNavigation = false;
			this.dgLoadShedTriggers.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.dgLoadShedTriggers.BackgroundColor = Color.SteelBlue;
			this.dgLoadShedTriggers.CaptionVisible = false;
			this.dgLoadShedTriggers.DataMember = "";
			this.dgLoadShedTriggers.DataSource = this.bindingSourceLoadShedTriggers;
			this.dgLoadShedTriggers.HeaderForeColor = SystemColors.ControlText;
			this.dgLoadShedTriggers.Location = new System.Drawing.Point(104, 178);
			this.dgLoadShedTriggers.Name = "dgLoadShedTriggers";
			this.dgLoadShedTriggers.ReadOnly = true;
			this.dgLoadShedTriggers.Size = new System.Drawing.Size(353, 240);
			this.dgLoadShedTriggers.TabIndex = 0;
			this.dgLoadShedTriggers.Resize += new System.EventHandler(dgLoadShedTriggers_Resize);
			this.dgLoadShedTriggers.DoubleClick += new System.EventHandler(dgLoadShedTriggers_DoubleClick);
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnCancel.Location = new System.Drawing.Point(357, 438);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(60, 20);
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(BtnCancel_Click);
			this.lblAddLoadShedTrigger.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblAddLoadShedTrigger.Font = new System.Drawing.Font("Tahoma", 10f, System.Drawing.FontStyle.Bold);
			this.lblAddLoadShedTrigger.Location = new System.Drawing.Point(120, 117);
			this.lblAddLoadShedTrigger.Name = "lblAddLoadShedTrigger";
			this.lblAddLoadShedTrigger.Size = new System.Drawing.Size(320, 20);
			this.lblAddLoadShedTrigger.TabIndex = 9;
			this.lblAddLoadShedTrigger.Text = "Add Load Shed Trigger to Area";
			this.lblAddLoadShedTrigger.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnAdd.Location = new System.Drawing.Point(297, 438);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(60, 20);
			this.btnAdd.TabIndex = 1;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new System.EventHandler(BtnAdd_Click);
			base.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			base.ClientSize = new System.Drawing.Size(578, 514);
			base.Controls.Add(this.btnAdd);
			base.Controls.Add(this.lblAddLoadShedTrigger);
			base.Controls.Add(this.btnCancel);
			base.Controls.Add(this.dgLoadShedTriggers);
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "AreaLoadShedTriggerAddForm";
			base.ShowIcon = false;
			base.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "";
			base.Load += new System.EventHandler(AreaLoadShedTriggerAddForm_Load);
			base.Controls.SetChildIndex(this.dgLoadShedTriggers, 0);
			base.Controls.SetChildIndex(this.btnCancel, 0);
			base.Controls.SetChildIndex(this.lblAddLoadShedTrigger, 0);
			base.Controls.SetChildIndex(this.btnAdd, 0);
			base.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			((System.ComponentModel.ISupportInitialize)this.pictureBoxLogo).EndInit();
			((System.ComponentModel.ISupportInitialize)this.bindingSourceLoadShedTriggers).EndInit();
			((System.ComponentModel.ISupportInitialize)this.dgLoadShedTriggers).EndInit();
			base.ResumeLayout(false);
		}

		/// <summary>
		/// Localized texts and the shaded add-device colors are set after InitializeComponent, so
		/// they replace the designer's fixed strings and SteelBlue grid background.
		/// </summary>
		public AreaLoadShedTriggerAddForm()
		{
			InitializeComponent();
			base.BackColor = PCconfigToolBaseForm.ShadeAddDeviceBackcolor;
			dgLoadShedTriggers.BackgroundColor = Base.PCconfigToolBaseDataGrid.ShadeAddDeviceDatagridBackcolor;
			lblAddLoadShedTrigger.Text = ConfigResources.AddLoadShedTriggerToArea;
			btnAdd.Text = CommonResources.Add;
			btnCancel.Text = CommonResources.Cancel;
		}

		private void AreaLoadShedTriggerAddForm_Load(object sender, EventArgs e)
		{
			PopulateAvailableLoadShedTriggers();
		}

		private void PopulateAvailableLoadShedTriggers()
		{
			bindingSourceLoadShedTriggers.DataSource = LoadShedTrigger.GetAvailableLoadShedTriggers();
			DataGridTableStyle dataGridTableStyle = new DataGridTableStyle();
			dataGridTableStyle.MappingName = "LoadShedTrigger";
			DataGridTextBoxColumn dataGridTextBoxColumn = new DataGridTextBoxColumn();
			// The grid shows only the columns added to this style, here UserDefinedId and
			// Description; a null value shows as empty text.
			dataGridTextBoxColumn.MappingName = "UserDefinedId";
			dataGridTextBoxColumn.HeaderText = ConfigResources.Id;
			dataGridTextBoxColumn.Width = 75;
			dataGridTextBoxColumn.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn);
			DataGridTextBoxColumn dataGridTextBoxColumn2 = new DataGridTextBoxColumn();
			dataGridTextBoxColumn2.MappingName = "Description";
			dataGridTextBoxColumn2.HeaderText = CommonResources.Description;
			dataGridTextBoxColumn2.Width = 190;
			dataGridTextBoxColumn2.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn2);
			dgLoadShedTriggers.TableStyles.Clear();
			dgLoadShedTriggers.TableStyles.Add(dataGridTableStyle);
			// Passes one flag per styled column: true for Id and false for Description.
			// dgLoadShedTriggers_Resize repeats the same call.
			ConfigurationMgrLocal.resizeDataGridCols(dgLoadShedTriggers, new bool[2] { true, false });
		}

		private void BtnCancel_Click(object sender, EventArgs e)
		{
			Close();
		}

		private void BtnAdd_Click(object sender, EventArgs e)
		{
			// Reuses the double-click handler, so both ways of choosing a trigger go through the
			// same assign-and-close steps.
			dgLoadShedTriggers_DoubleClick(this, new EventArgs());
		}

		private void dgLoadShedTriggers_DoubleClick(object sender, EventArgs e)
		{
			// With no rows, nothing is assigned and the form simply closes below.
			if (bindingSourceLoadShedTriggers.Count > 0)
			{
				LoadShedTrigger selectedLoadShedTrigger = (LoadShedTrigger)bindingSourceLoadShedTriggers.Current;
				try
				{
					// A LumaCANMessageLostException coming out of the progress call is caught
					// here; other exceptions are not.
					ProcessWithIndeterminateProgress((IndeterminateProgressDelegate)delegate
					{
						selectedLoadShedTrigger.AssignToArea(ConfigurationMgr.CurrentArea);
					});
				}
				catch (LumaCANMessageLostException)
				{
					MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
					// Returning skips Close, so after the error the user can try again or cancel.
					return;
				}
			}
			Close();
		}

		private void dgLoadShedTriggers_Resize(object sender, EventArgs e)
		{
			ConfigurationMgrLocal.resizeDataGridCols(dgLoadShedTriggers, new bool[2] { true, false });
		}
	}
}
