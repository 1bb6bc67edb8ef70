namespace PCconfigToolApp.UI.Configuring
{
	using PCconfigToolApp.Entities;
	using PCconfigToolApp.UI.Base;
	using PCconfigToolApp.UI.StringResources;
	using PCconfigToolApp.UI.UserControls;
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	public class InputListForm : PCconfigToolBaseForm
	{
		private IContainer components;
		private Label lblAIBoards;
		private PCconfigToolBaseDataGrid dgInputs;
		private BindingSource bindingSourceInputs;
		private Button btnEdit;
		private ConfigNavigationUC configNavigationUC1;
		private Button btnAdd;
		private Button btnDelete;

		public InputListForm()
		{
			this.InitializeComponent();

			// apply resource strings
			this.lblAIBoards.Text = PCconfigToolApp.UI.StringResources.ConfigResources.Inputs;
			this.btnEdit.Text = CommonResources.Edit;
			this.btnAdd.Text = CommonResources.Add;
			this.btnDelete.Text = CommonResources.Delete;
		}

		private void InputListForm_Load(object sender, System.EventArgs e)
		{
		}

		private void PopulateInputs()
		{
			List<ILumaCanDevice> list = new List<ILumaCanDevice>();
			List<ILumaCanDevice> list1 = new List<ILumaCanDevice>();
			List<ILumaCanDevice> list2 = new List<ILumaCanDevice>();
			foreach (AIBoard _aIBoard in AIBoard.GetAllAIBoards())
			{
				if (!list1.Contains(_aIBoard))
				{
					list.Add(_aIBoard);
					list1.Add(_aIBoard);
				}
			}
			foreach (DigitalSwitch _digitalSwitch in DigitalSwitch.GetAllDigitalSwitches())
			{
				if (!list2.Contains(_digitalSwitch))
				{
					list.Add(_digitalSwitch);
					list2.Add(_digitalSwitch);
				}
			}
			// Mono reads a List's item type from its first item (AIBoard), an array's from its element type.
			this.bindingSourceInputs.DataSource = list.ToArray();
			DataGridTableStyle dataGridTableStyle = new DataGridTableStyle();
			dataGridTableStyle.MappingName = "ILumaCanDevice";
			DataGridTextBoxColumn dataGridTextBoxColumn = new DataGridTextBoxColumn();
			dataGridTextBoxColumn.MappingName = "LumaCANAddress";
			dataGridTextBoxColumn.HeaderText = CommonResources.LumaCAN;
			dataGridTextBoxColumn.Width = 80;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn);
			DataGridTextBoxColumn dataGridTextBoxColumn1 = new DataGridTextBoxColumn();
			dataGridTextBoxColumn1.MappingName = "TypeDescription";
			dataGridTextBoxColumn1.HeaderText = CommonResources.Type;
			dataGridTextBoxColumn1.Width = 35;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn1);
			DataGridTextBoxColumn dataGridTextBoxColumn2 = new DataGridTextBoxColumn();
			dataGridTextBoxColumn2.MappingName = "Description";
			dataGridTextBoxColumn2.HeaderText = CommonResources.Description;
			dataGridTextBoxColumn2.Width = 145;
			dataGridTextBoxColumn2.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn2);
			this.dgInputs.TableStyles.Clear();
			this.dgInputs.TableStyles.Add(dataGridTableStyle);
			ConfigurationMgrLocal.resizeDataGridCols(this.dgInputs, new bool[] { true, true, false });
		}

		private void DgAIBoards_Click(object sender, System.EventArgs e)
		{
			if (this.bindingSourceInputs.Count > 0)
			{
				if (this.bindingSourceInputs.Current is AIBoard)
				{
					InputDetailForm inputDetailForm = new InputDetailForm();
					inputDetailForm.AIBoard = (AIBoard)this.bindingSourceInputs.Current;
					base.openNewForm(this, inputDetailForm);
					return;
				}
				if (this.bindingSourceInputs.Current is DigitalSwitch)
				{
					DigitalSwitchDetailForm digitalSwitchDetailForm = new DigitalSwitchDetailForm();
					digitalSwitchDetailForm.DigitalSwitch = (DigitalSwitch)this.bindingSourceInputs.Current;
					base.openNewForm(this, digitalSwitchDetailForm);
				}
			}
		}

		private void InputListForm_GotFocus(object sender, System.EventArgs e)
		{
			this.PopulateInputs();
		}

		private void dgInputs_Resize(object sender, System.EventArgs e)
		{
			ConfigurationMgrLocal.resizeDataGridCols(this.dgInputs, new bool[] { true, true, false });
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			if (this.bindingSourceInputs.Count > 0)
			{
				DialogResult dialogResult = System.Windows.Forms.MessageBox.Show(PCconfigToolApp.UI.StringResources.ConfigResources.NodeDeleteVerifyWarnMess, string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2);
				if (dialogResult == DialogResult.Yes)
				{
					if (this.bindingSourceInputs.Current is AIBoard)
					{
						AIBoard current = (AIBoard)this.bindingSourceInputs.Current;
						foreach (OccSensor occSensor in current.OccSensors)
						{
							Area area = Area.GetAreaDeviceAssignedTo(occSensor);
							if (area != null)
							{
								occSensor.UnAssignFromArea(area);
							}
						}
						foreach (Photocell photocell in current.Photocells)
						{
							Area area1 = Area.GetAreaDeviceAssignedTo(photocell);
							if (area1 == null)
							{
								continue;
							}
							photocell.UnassignFromArea(area1);
						}
						foreach (SwitchButton switchButton in current.SwitchButtons)
						{
							Area area2 = Area.GetAreaDeviceAssignedTo(switchButton);
							if (area2 == null)
							{
								continue;
							}
							switchButton.UnassignFromArea(area2);
						}
						current.Delete();
					}
					else if (this.bindingSourceInputs.Current is DigitalSwitch)
					{
						DigitalSwitch digitalSwitch = (DigitalSwitch)this.bindingSourceInputs.Current;
						for (int i = digitalSwitch.Buttons.Count - 1; i >= 0; i--)
						{
							Area area3 = Area.GetAreaDeviceAssignedTo(digitalSwitch.Buttons[i]);
							if (area3 == null)
							{
								digitalSwitch.Buttons[i].ClearChannelsAndGroups();
							}
							else
							{
								digitalSwitch.Buttons[i].UnassignFromArea(area3);
							}
						}
						digitalSwitch.Delete();
					}
					this.PopulateInputs();
				}
			}
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			if (ConfigurationMgrLocal.availableNodeIdsCount() == 0)
			{
				System.Windows.Forms.MessageBox.Show(PCconfigToolApp.UI.StringResources.ConfigResources.NodeLimitReached, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}
			base.openNewForm(this, new AI_DS_AddForm());
		}

		private void InputListForm_Activated(object sender, System.EventArgs e)
		{
			this.PopulateInputs();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			this.lblAIBoards = new Label();
			this.bindingSourceInputs = new BindingSource(this.components);
			this.dgInputs = new PCconfigToolBaseDataGrid();
			this.btnEdit = new Button();
			this.configNavigationUC1 = new ConfigNavigationUC();
			this.btnAdd = new Button();
			this.btnDelete = new Button();
			((ISupportInitialize)this.pictureBoxLogo).BeginInit();
			((ISupportInitialize)this.bindingSourceInputs).BeginInit();
			((ISupportInitialize)this.dgInputs).BeginInit();
			this.SuspendLayout();
			// lblAIBoards
			this.lblAIBoards.Anchor = AnchorStyles.Top;
			this.lblAIBoards.Font = new Font("Tahoma", 12f, FontStyle.Bold);
			this.lblAIBoards.Location = new Point(228, 157);
			this.lblAIBoards.Name = "lblAIBoards";
			this.lblAIBoards.Size = new Size(98, 20);
			this.lblAIBoards.TabIndex = 9;
			this.lblAIBoards.Text = "Inputs";
			this.lblAIBoards.TextAlign = ContentAlignment.TopCenter;
			// dgInputs
			this.dgInputs.AllowNavigation = false;
			this.dgInputs.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.dgInputs.BackgroundColor = Color.SteelBlue;
			this.dgInputs.CaptionVisible = false;
			this.dgInputs.DataMember = "";
			this.dgInputs.DataSource = this.bindingSourceInputs;
			this.dgInputs.HeaderForeColor = SystemColors.ControlText;
			this.dgInputs.Location = new Point(82, 196);
			this.dgInputs.Name = "dgInputs";
			this.dgInputs.ReadOnly = true;
			this.dgInputs.Size = new Size(394, 184);
			this.dgInputs.TabIndex = 1;
			this.dgInputs.Resize += new EventHandler(this.dgInputs_Resize);
			this.dgInputs.DoubleClick += new EventHandler(this.DgAIBoards_Click);
			// btnEdit
			this.btnEdit.Anchor = AnchorStyles.Bottom;
			this.btnEdit.Location = new Point(253, 443);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new Size(50, 20);
			this.btnEdit.TabIndex = 2;
			this.btnEdit.Text = "Edit";
			this.btnEdit.Click += new EventHandler(this.DgAIBoards_Click);
			// configNavigationUC1
			this.configNavigationUC1.Anchor = AnchorStyles.Bottom;
			this.configNavigationUC1.BackColor = Color.FromArgb(202, 225, 255);
			this.configNavigationUC1.Location = new Point(126, 469);
			this.configNavigationUC1.Name = "configNavigationUC1";
			this.configNavigationUC1.Size = new Size(320, 25);
			this.configNavigationUC1.TabIndex = 3;
			// btnAdd
			this.btnAdd.Anchor = AnchorStyles.Bottom;
			this.btnAdd.Location = new Point(197, 443);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new Size(50, 20);
			this.btnAdd.TabIndex = 10;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
			// btnDelete
			this.btnDelete.Anchor = AnchorStyles.Bottom;
			this.btnDelete.Location = new Point(309, 443);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new Size(50, 20);
			this.btnDelete.TabIndex = 11;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
			// InputListForm
			this.AutoScaleDimensions = new SizeF(96f, 96f);
			this.AutoScaleMode = AutoScaleMode.Dpi;
			this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.ClientSize = new Size(578, 514);
			this.Controls.Add(this.btnDelete);
			this.Controls.Add(this.btnAdd);
			this.Controls.Add(this.configNavigationUC1);
			this.Controls.Add(this.dgInputs);
			this.Controls.Add(this.lblAIBoards);
			this.Controls.Add(this.btnEdit);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InputListForm";
			this.ShowIcon = false;
			this.SizeGripStyle = SizeGripStyle.Show;
			this.Text = "";
			this.Load += new EventHandler(this.InputListForm_Load);
			this.Activated += new EventHandler(this.InputListForm_Activated);
			this.GotFocus += new EventHandler(this.InputListForm_GotFocus);
			this.Controls.SetChildIndex(this.btnEdit, 0);
			this.Controls.SetChildIndex(this.lblAIBoards, 0);
			this.Controls.SetChildIndex(this.dgInputs, 0);
			this.Controls.SetChildIndex(this.configNavigationUC1, 0);
			this.Controls.SetChildIndex(this.btnAdd, 0);
			this.Controls.SetChildIndex(this.btnDelete, 0);
			this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			((ISupportInitialize)this.pictureBoxLogo).EndInit();
			((ISupportInitialize)this.bindingSourceInputs).EndInit();
			((ISupportInitialize)this.dgInputs).EndInit();
			this.ResumeLayout(false);
		}
	}
}
