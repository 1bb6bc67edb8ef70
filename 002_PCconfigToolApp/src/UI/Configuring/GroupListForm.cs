using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Exceptions;

namespace PCconfigToolApp.UI.Configuring
{
	/// <summary>
	/// The GroupListForm lists the Groups
	/// </summary>
	public class GroupListForm : PCconfigToolBaseForm
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnDelete;
		private System.Windows.Forms.BindingSource bindingSourceGroups;
		private System.Windows.Forms.Label lblGroups;
		private System.Windows.Forms.Button btnEdit;
		private PCconfigToolApp.UI.UserControls.ConfigNavigationUC configNavigationUC1;
		private PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid dgGroups;

		/// <summary>
		/// Constructor for the GroupListForm.
		/// </summary>
		public GroupListForm()
		{
			//
			// Required for Windows Form Designer support
			//

			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used
		/// </summary>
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
			components = new System.ComponentModel.Container();
			btnAdd = new System.Windows.Forms.Button();
			btnDelete = new System.Windows.Forms.Button();
			bindingSourceGroups = new System.Windows.Forms.BindingSource(components);
			dgGroups = new PCconfigToolApp.UI.Base.PCconfigToolBaseDataGrid();
			lblGroups = new System.Windows.Forms.Label();
			btnEdit = new System.Windows.Forms.Button();
			configNavigationUC1 = new PCconfigToolApp.UI.UserControls.ConfigNavigationUC();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.bindingSourceGroups)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dgGroups)).BeginInit();
			this.SuspendLayout();
			
			// 
			// btnAdd
			// 
			btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
			btnAdd.Location = new System.Drawing.Point(180, 443);
			btnAdd.Name = "btnAdd";
			btnAdd.Size = new System.Drawing.Size(65, 20);
			btnAdd.TabIndex = 1;
			btnAdd.Text = "Add";
			btnAdd.Click += new System.EventHandler(BtnAdd_Click);
			// 
			// btnDelete
			// 
			btnDelete.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
			btnDelete.Location = new System.Drawing.Point(310, 443);
			btnDelete.Name = "btnDelete";
			btnDelete.Size = new System.Drawing.Size(65, 20);
			btnDelete.TabIndex = 3;
			btnDelete.Text = "Delete";
			btnDelete.Click += new System.EventHandler(BtnDelete_Click);
			// 
			// dgGroups
			// 
			dgGroups.AllowNavigation = false;
			dgGroups.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
							| System.Windows.Forms.AnchorStyles.Left)
							| System.Windows.Forms.AnchorStyles.Right));
			dgGroups.BackgroundColor = System.Drawing.Color.SteelBlue;
			dgGroups.CaptionVisible = false;
			dgGroups.DataMember = "";
			dgGroups.DataSource = this.bindingSourceGroups;
			dgGroups.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			dgGroups.Location = new System.Drawing.Point(82, 196);
			dgGroups.Name = "dgGroups";
			dgGroups.ReadOnly = true;
			dgGroups.Size = new System.Drawing.Size(394, 184);
			dgGroups.TabIndex = 0;
			dgGroups.Resize += new System.EventHandler(dgGroups_Resize);
			dgGroups.DoubleClick += new System.EventHandler(this.DgGroups_Click);
			dgGroups.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DgGroups_KeyDown);
			// 
			// lblGroups
			// 
			lblGroups.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top)));
			lblGroups.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
			lblGroups.Location = new System.Drawing.Point(126, 157);
			lblGroups.Name = "lblGroups";
			lblGroups.Size = new System.Drawing.Size(284, 20);
			lblGroups.TabIndex = 9;
			lblGroups.Text = "Groups";
			lblGroups.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// btnEdit
			// 
			btnEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
			btnEdit.Location = new System.Drawing.Point(245, 443);
			btnEdit.Name = "btnEdit";
			btnEdit.Size = new System.Drawing.Size(65, 20);
			btnEdit.TabIndex = 2;
			btnEdit.Text = "Edit";
			btnEdit.Click += new System.EventHandler(BtnEdit_Click);
			// 
			// configNavigationUC1
			// 
			configNavigationUC1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom)));
			configNavigationUC1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(202)), ((System.Byte)(225)), ((System.Byte)(255)));
			configNavigationUC1.Location = new System.Drawing.Point(126, 469);
			configNavigationUC1.Name = "configNavigationUC1";
			configNavigationUC1.Size = new System.Drawing.Size(320, 25);
			configNavigationUC1.TabIndex = 7;
			// 
			// GroupListForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			ClientSize = new System.Drawing.Size(578, 514);
			this.Controls.Add(configNavigationUC1);
			this.Controls.Add(lblGroups);
			this.Controls.Add(btnAdd);
			this.Controls.Add(dgGroups);
			this.Controls.Add(btnEdit);
			this.Controls.Add(btnDelete);
			MaximizeBox = false;
			MinimizeBox = false;
			this.Name = "GroupListForm";
			ShowIcon = false;
			SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
			Text = "";
			Load += new System.EventHandler(GroupListForm_Load);
			Activated += new System.EventHandler(GroupListForm_Activated);
			this.Controls.SetChildIndex(btnDelete, 0);
			this.Controls.SetChildIndex(btnEdit, 0);
			this.Controls.SetChildIndex(dgGroups, 0);
			this.Controls.SetChildIndex(btnAdd, 0);
			this.Controls.SetChildIndex(lblGroups, 0);
			this.Controls.SetChildIndex(configNavigationUC1, 0);
			this.Controls.SetChildIndex(pictureBoxLogo, 0);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.bindingSourceGroups)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dgGroups)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// GroupListForm load event handler
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void GroupListForm_Load(object sender, EventArgs e)
		{
			// Captions come from the string resources at load and replace the designer text.
			lblGroups.Text = ConfigResources.Groups;
			this.btnAdd.Text = CommonResources.Add;
			this.btnEdit.Text = CommonResources.Edit;
			this.btnDelete.Text = CommonResources.Delete;

			PopulateGroups();
		}

		/// <summary>
		/// Gets all of the Groups and populates the Group grid
		/// </summary>
		private void PopulateGroups()
		{
			// Sort the Groups by Id
			SortedList<int, Group> groups = new SortedList<int, Group>();
			// SortedList.Add throws on a duplicate key, so two groups sharing an Id stop the list
			// from loading.
			foreach (Group group in Group.GetAllGroups())
				groups.Add(group.Id, group);

			// The grid binds a new list copied from the sorted values, so rows always appear in
			// ascending Id order.
			bindingSourceGroups.DataSource = new List<Group>(groups.Values);

			// Create Group table style
			DataGridTableStyle tableStyle = new DataGridTableStyle();
			// Matched against the name of the bound list; if they differ the grid ignores these
			// column styles and shows default columns.
			tableStyle.MappingName = "Group";

			// Create ID column style
			DataGridTextBoxColumn IdStyle = new DataGridTextBoxColumn();
			IdStyle.MappingName = "DisplayId";
			IdStyle.NullText = string.Empty;
			IdStyle.HeaderText = CommonResources.Number;
			IdStyle.Width = 60;
			tableStyle.GridColumnStyles.Add(IdStyle);

			// Create Type column style
			DataGridTextBoxColumn TypeStyle = new DataGridTextBoxColumn();
			TypeStyle.MappingName = "TypeDescription";
			TypeStyle.NullText = string.Empty;
			TypeStyle.HeaderText = CommonResources.Type;
			TypeStyle.Width = 90;
			tableStyle.GridColumnStyles.Add(TypeStyle);

			// Create Description column style
			DataGridTextBoxColumn DescStyle = new DataGridTextBoxColumn();
			DescStyle.MappingName = "Description";
			DescStyle.NullText = string.Empty;
			DescStyle.HeaderText = CommonResources.Description;
			tableStyle.GridColumnStyles.Add(DescStyle);

			// Set groups grid table style
			dgGroups.TableStyles.Clear();
			dgGroups.TableStyles.Add(tableStyle);

			//resize of columns
			ConfigurationMgrLocal.resizeDataGridCols(dgGroups, true, true, false);
		}

		/// <summary>
		/// Add event handler
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void BtnAdd_Click(object sender, EventArgs e)
		{
			// Add the Group, showing the
			// IndeterminateProgressForm while doing so
			GroupDetailForm groupDetail = new GroupDetailForm();

			try
			{
				ProcessWithIndeterminateProgress(delegate()
				{
					groupDetail.Group = Group.Create();
				});
			}
			catch (LumaCANMessageLostException)
			{
				MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
				DialogResult result = MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty,
												MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				// No detail form is opened when the group could not be created.
				return;
			}

			// Open the GroupDetailForm for the new group
			openNewForm(this, groupDetail);
		}

		/// <summary>
		/// Opens the selected group for editing
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void DgGroups_Click(object sender, EventArgs e)
		{
			// Current is null on an empty list, so there is nothing to open.
			if (bindingSourceGroups.Count > 0)
			{
				Group group = (Group)this.bindingSourceGroups.Current;
				
				// Open the GroupDetailForm for the selected group
				GroupDetailForm groupDetail = new GroupDetailForm();
				groupDetail.Group = group;
				openNewForm(this, groupDetail);
			}
		}

		/// <summary>
		/// Delete event handler
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void BtnDelete_Click(object sender, EventArgs e)
		{
			Delete();
		}

		/// <summary>
		/// Groups datagrid key down event handler
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void DgGroups_KeyDown(object sender, KeyEventArgs e)
		{
			// Backspace in the grid goes through the same confirmation as the Delete button.
			if (e.KeyValue == (int)Keys.Back)
				Delete();
		}

		/// <summary>
		/// Deletes the specified group
		/// </summary>
		private void Delete()
		{
			// Confirm that the user had reason enough
			// to select the delete action
			if (bindingSourceGroups.Count > 0)
			{
				// The selection is read before the prompt: closing the prompt activates the form,
				// whose Activated handler reloads the list and moves the current row to the first.
				Group selectedGroup = (Group)bindingSourceGroups.Current;
				MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
				// Button2 is No, so pressing Enter on the prompt does not delete.
				DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion,string.Empty, 
					MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

				if (result == DialogResult.Yes)
				{
					// Delete the group, showing the IndeterminateProgressForm while doing so
					try
					{
						ProcessWithIndeterminateProgress(delegate()
						{
							selectedGroup.Delete();
						});
					}
					catch (LumaCANMessageLostException)
					{
						MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
						DialogResult resultLumaCan = MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty,
							MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
						// On a lost message the list is left as it was, with no reload.
						return;
					}

					// Rebuild the list so the deleted group drops out of the grid.
					PopulateGroups();
				}
			}
		}

		/// <summary>
		/// Edit event handler
		/// </summary>
		/// <param name="sender">The object that sent the event</param>
		/// <param name="e">The event arguments</param>
		private void BtnEdit_Click(object sender, EventArgs e)
		{
			// Edit reuses the double-click path, so it opens the current row.
			DgGroups_Click(this, new EventArgs());
		}

		/// <summary>
		/// Resize the columns when user resizes the form.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void dgGroups_Resize(object sender, System.EventArgs e)
		{
			ConfigurationMgrLocal.resizeDataGridCols(dgGroups, true, true, false);
		}

		private void GroupListForm_Activated(object sender, EventArgs e)
		{
			// Reload on every activation so changes made in a detail form show once this screen is
			// back in front.
			PopulateGroups();
		}
	}

}
