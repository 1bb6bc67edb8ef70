/*
 * Lists the photocells assigned to ConfigurationMgr.CurrentArea and offers add, edit and delete.
 * PopulatePhotocellList rebuilds the grid on Load, on each activation and after a successful
 * delete, each time from a fresh copy of the area's Photocells values. Add opens
 * AreaPhotocellAddForm unless the area has reached its device cap. Edit and double-click open
 * AreaPhotocellDetailForm for the current row. Delete and Backspace unassign the current photocell
 * inside an indeterminate progress call.
 */
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.UserControls;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.Configuring.Areas
{
	public class AreaPhotocellListForm : PCconfigToolBaseForm
	{
		private IContainer components = null;

		private Label lblPhotocells;

		private Base.PCconfigToolBaseDataGrid dgPhotocells;

		private BindingSource bindingSourceAreaPhotocells;

		private Button btnAdd;

		private Button btnDelete;

		private AreaNavigationUC areaNavigationUC1;

		private Button btnEdit;

		private Label lblArea;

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
			components = new System.ComponentModel.Container();
			this.lblPhotocells = new System.Windows.Forms.Label();
			this.bindingSourceAreaPhotocells = new System.Windows.Forms.BindingSource(this.components);
			this.dgPhotocells = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnDelete = new System.Windows.Forms.Button();
			this.areaNavigationUC1 = new PCconfigToolApp.UI.UserControls.AreaNavigationUC();
			this.btnEdit = new System.Windows.Forms.Button();
			this.lblArea = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)this.pictureBoxLogo).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.bindingSourceAreaPhotocells).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.dgPhotocells).BeginInit();
			base.SuspendLayout();
			this.lblPhotocells.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.lblPhotocells.Font = new System.Drawing.Font("Tahoma", 12f, System.Drawing.FontStyle.Bold);
			this.lblPhotocells.Location = new System.Drawing.Point(128, 141);
			this.lblPhotocells.Name = "lblPhotocells";
			this.lblPhotocells.Size = new System.Drawing.Size(300, 27);
			this.lblPhotocells.TabIndex = 10;
			this.lblPhotocells.Text = "Photocells";
			this.lblPhotocells.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.dgPhotocells.AllowNavigation = false;
			this.dgPhotocells.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right;
			this.dgPhotocells.BackgroundColor = System.Drawing.Color.SteelBlue;
			this.dgPhotocells.CaptionVisible = false;
			this.dgPhotocells.DataMember = "";
			this.dgPhotocells.DataSource = this.bindingSourceAreaPhotocells;
			this.dgPhotocells.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.dgPhotocells.Location = new System.Drawing.Point(122, 235);
			this.dgPhotocells.Name = "dgPhotocells";
			this.dgPhotocells.ReadOnly = true;
			this.dgPhotocells.Size = new System.Drawing.Size(306, 112);
			this.dgPhotocells.TabIndex = 0;
			this.dgPhotocells.Resize += new System.EventHandler(dgPhotocells_Resize);
			this.dgPhotocells.DoubleClick += new System.EventHandler(dgPhotocells_DoubleClick);
			this.dgPhotocells.KeyDown += new System.Windows.Forms.KeyEventHandler(DgPhotocells_KeyDown);
			this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnAdd.Location = new System.Drawing.Point(177, 376);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(65, 20);
			this.btnAdd.TabIndex = 1;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new System.EventHandler(BtnAdd_Click);
			this.btnDelete.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnDelete.Location = new System.Drawing.Point(307, 376);
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(65, 20);
			this.btnDelete.TabIndex = 3;
			this.btnDelete.Text = "Delete";
			this.btnDelete.Click += new System.EventHandler(BtnDelete_Click);
			this.areaNavigationUC1.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.areaNavigationUC1.BackColor = System.Drawing.Color.FromArgb(202, 225, 255);
			this.areaNavigationUC1.Location = new System.Drawing.Point(122, 399);
			this.areaNavigationUC1.Name = "areaNavigationUC1";
			this.areaNavigationUC1.Size = new System.Drawing.Size(320, 25);
			this.areaNavigationUC1.TabIndex = 5;
			this.btnEdit.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.btnEdit.Location = new System.Drawing.Point(242, 376);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new System.Drawing.Size(65, 20);
			this.btnEdit.TabIndex = 2;
			this.btnEdit.Text = "Edit";
			this.btnEdit.Click += new System.EventHandler(BtnEdit_Click);
			this.lblArea.Font = new System.Drawing.Font("Tahoma", 9f, System.Drawing.FontStyle.Bold);
			this.lblArea.Location = new System.Drawing.Point(10, 185);
			this.lblArea.Name = "lblArea";
			this.lblArea.Size = new System.Drawing.Size(300, 14);
			this.lblArea.TabIndex = 9;
			this.lblArea.Text = "Area: ";
			base.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			base.ClientSize = new System.Drawing.Size(578, 514);
			base.Controls.Add(this.areaNavigationUC1);
			base.Controls.Add(this.lblArea);
			base.Controls.Add(this.lblPhotocells);
			base.Controls.Add(this.dgPhotocells);
			base.Controls.Add(this.btnEdit);
			base.Controls.Add(this.btnAdd);
			base.Controls.Add(this.btnDelete);
			base.MaximizeBox = false;
			base.MinimizeBox = false;
			base.Name = "AreaPhotocellListForm";
			base.ShowIcon = false;
			base.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			this.Text = "";
			base.Load += new System.EventHandler(AreaPhotocellListForm_Load);
			base.Activated += new System.EventHandler(AreaPhotocellListForm_Activated);
			base.Controls.SetChildIndex(this.btnDelete, 0);
			base.Controls.SetChildIndex(this.btnAdd, 0);
			base.Controls.SetChildIndex(this.btnEdit, 0);
			base.Controls.SetChildIndex(this.dgPhotocells, 0);
			base.Controls.SetChildIndex(this.lblPhotocells, 0);
			base.Controls.SetChildIndex(this.lblArea, 0);
			base.Controls.SetChildIndex(this.areaNavigationUC1, 0);
			base.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			((System.ComponentModel.ISupportInitialize)this.pictureBoxLogo).EndInit();
			((System.ComponentModel.ISupportInitialize)this.bindingSourceAreaPhotocells).EndInit();
			((System.ComponentModel.ISupportInitialize)this.dgPhotocells).EndInit();
			base.ResumeLayout(false);
		}

		public AreaPhotocellListForm()
		{
			InitializeComponent();
			lblPhotocells.Text = CommonResources.Assigned + " " + ConfigResources.Photocells;
			btnAdd.Text = CommonResources.Add;
			btnEdit.Text = CommonResources.Edit;
			btnDelete.Text = CommonResources.Delete;
			lblArea.Text = ConfigResources.Area + ": ";
			// The label gets the area description only when an area is set; otherwise it keeps
			// just the prefix.
			if (ConfigurationMgr.CurrentArea != null)
			{
				lblArea.Text += ConfigurationMgr.CurrentArea.Description;
			}
		}

		private void AreaPhotocellListForm_Load(object sender, EventArgs e)
		{
			PopulatePhotocellList();
		}

		private void PopulatePhotocellList()
		{
			// Copies the values into a new list on every call, so the grid shows the collection as
			// it is at that moment.
			List<Photocell> list = new List<Photocell>();
			foreach (Photocell value in ConfigurationMgr.CurrentArea.Photocells.Values)
			{
				list.Add(value);
			}
			bindingSourceAreaPhotocells.DataSource = list;
			// Passing false means only the items changed, not the property schema, so the grid
			// rereads its rows.
			bindingSourceAreaPhotocells.ResetBindings(false);
			DataGridTableStyle dataGridTableStyle = new DataGridTableStyle();
			dataGridTableStyle.MappingName = "Photocell";
			DataGridTextBoxColumn dataGridTextBoxColumn = new DataGridTextBoxColumn();
			dataGridTextBoxColumn.MappingName = "UserDefinedId";
			dataGridTextBoxColumn.HeaderText = ConfigResources.IdAbbreviated;
			// Only the abbreviated Id column gets a fixed starting width; Type and Description
			// keep the default width.
			dataGridTextBoxColumn.Width = 25;
			dataGridTextBoxColumn.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn);
			DataGridTextBoxColumn dataGridTextBoxColumn2 = new DataGridTextBoxColumn();
			dataGridTextBoxColumn2.MappingName = "TypeDescription";
			dataGridTextBoxColumn2.HeaderText = CommonResources.Type;
			dataGridTextBoxColumn2.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn2);
			DataGridTextBoxColumn dataGridTextBoxColumn3 = new DataGridTextBoxColumn();
			dataGridTextBoxColumn3.MappingName = "Description";
			dataGridTextBoxColumn3.HeaderText = CommonResources.Description;
			dataGridTextBoxColumn3.NullText = string.Empty;
			dataGridTableStyle.GridColumnStyles.Add(dataGridTextBoxColumn3);
			dgPhotocells.TableStyles.Clear();
			dgPhotocells.TableStyles.Add(dataGridTableStyle);
			// One flag per styled column, in the order Id, Type, Description. dgPhotocells_Resize
			// repeats the same call.
			ConfigurationMgrLocal.resizeDataGridCols(dgPhotocells, new bool[3] { true, false, false });
		}

		private void BtnAdd_Click(object sender, EventArgs e)
		{
			// Caps the area at 16. With a DeviceCount of 15 the add form opens. With 16 or more, a
			// warning showing the limit 16 appears and no form opens.
			if (ConfigurationMgr.CurrentArea.DeviceCount >= 16)
			{
				MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
				MessageBox.Show(string.Format(ConfigResources.MaxAreaDevicesExceeded, (byte)16), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
			}
			else
			{
				AreaPhotocellAddForm form = new AreaPhotocellAddForm();
				openNewForm(this, form);
			}
		}

		private void BtnDelete_Click(object sender, EventArgs e)
		{
			DeletePhotocellFromArea();
		}

		private void DeletePhotocellFromArea()
		{
			if (bindingSourceAreaPhotocells.Count > 0)
			{
				Photocell selectedPhotocell = (Photocell)bindingSourceAreaPhotocells.Current;
				try
				{
					ProcessWithIndeterminateProgress((IndeterminateProgressDelegate)delegate
					{
						selectedPhotocell.UnassignFromArea(ConfigurationMgr.CurrentArea);
					});
				}
				catch (LumaCANMessageLostException)
				{
					// On a lost LumaCAN message, the user is told and the method returns before
					// repopulating, so the grid still lists the photocell.
					MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
					MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
					return;
				}
				PopulatePhotocellList();
			}
		}

		private void DgPhotocells_KeyDown(object sender, KeyEventArgs e)
		{
			// Key code 8 is Backspace, which deletes just like the Delete button.
			if (e.KeyValue == 8)
			{
				DeletePhotocellFromArea();
			}
		}

		private void BtnEdit_Click(object sender, EventArgs e)
		{
			dgPhotocells_DoubleClick(this, new EventArgs());
		}

		private void dgPhotocells_Resize(object sender, EventArgs e)
		{
			ConfigurationMgrLocal.resizeDataGridCols(dgPhotocells, new bool[3] { true, false, false });
		}

		private void AreaPhotocellListForm_Activated(object sender, EventArgs e)
		{
			// Refreshing here lets changes made in the add and detail forms show once this form is
			// active again.
			PopulatePhotocellList();
			dgPhotocells.Focus();
		}

		private void dgPhotocells_DoubleClick(object sender, EventArgs e)
		{
			if (bindingSourceAreaPhotocells.Count > 0)
			{
				Photocell photocell = (Photocell)bindingSourceAreaPhotocells.Current;
				AreaPhotocellDetailForm form = new AreaPhotocellDetailForm
				{
					Photocell = photocell
				};
				openNewForm(this, form);
			}
		}
	}
}
