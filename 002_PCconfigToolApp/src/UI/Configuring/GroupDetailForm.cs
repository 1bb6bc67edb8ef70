using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Edits a group's description and its channel ranges; each range is edited in
    /// GroupChannelRangeForm.
    /// </summary>
    public partial class GroupDetailForm : PCconfigToolBaseForm
    {
        public GroupDetailForm()
        {
            InitializeComponent();
            tbDescription.MaxLength = 50;
        }

        /// <summary>
        /// The group being edited; set by the caller before the form opens.
        /// </summary>
        public Group Group { get; set; }

        private void GroupDetailForm_Load(object sender, EventArgs e)
        {
            lblNumber.Text += Group.DisplayId;
            tbDescription.Text = Group.Description;
        }

        private void PopulateRanges()
        {
            bindingSourceRanges.DataSource = new List<GroupChannelRange>(Group.Ranges.Values);
            bindingSourceRanges.ResetBindings(false);

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "GroupChannelRange";

            DataGridTextBoxColumn startStyle = new DataGridTextBoxColumn();
            startStyle.MappingName = "RangeStartDisplay";
            startStyle.HeaderText = "Range Start";
            tableStyle.GridColumnStyles.Add(startStyle);

            DataGridTextBoxColumn stopStyle = new DataGridTextBoxColumn();
            stopStyle.MappingName = "RangeStopDisplay";
            stopStyle.HeaderText = "Range Stop";
            tableStyle.GridColumnStyles.Add(stopStyle);

            dgRanges.TableStyles.Clear();
            dgRanges.TableStyles.Add(tableStyle);
            ConfigurationMgrLocal.resizeDataGridCols(dgRanges, new bool[] { false, false });
        }

        private void BtnAdd_Click(object sender, EventArgs e)
        {
            if (Group.Ranges.Count >= Group.MAX_GROUP_CHANNELRANGES)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show("A group can have at most " + Group.MAX_GROUP_CHANNELRANGES + " channel ranges.", string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                return;
            }

            // A new range is only stored when GroupChannelRangeForm's OK creates it.
            GroupChannelRangeForm form = new GroupChannelRangeForm();
            form.Group = Group;
            form.ChannelRange = new GroupChannelRange()
            {
                GroupId = Group.Id,
                RangeIndex = (byte)Group.GetNextChannelRange(),
                IsNew = true
            };
            openNewForm(this, form);
        }

        private void DgRanges_Click(object sender, EventArgs e)
        {
            if (bindingSourceRanges.Count > 0)
            {
                GroupChannelRangeForm form = new GroupChannelRangeForm();
                form.Group = Group;
                form.ChannelRange = (GroupChannelRange)bindingSourceRanges.Current;
                openNewForm(this, form);
            }
        }

        private void BtnDelete_Click(object sender, EventArgs e)
        {
            if (bindingSourceRanges.Count == 0)
            {
                return;
            }

            GroupChannelRange selectedRange = (GroupChannelRange)bindingSourceRanges.Current;
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    selectedRange.Delete();
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            PopulateRanges();
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            if (tbDescription.Text.Trim().Length == 0)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(string.Format(CommonResources.FieldRequired, CommonResources.Description),
                    CommonResources.Required, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                return;
            }

            Group.Description = tbDescription.Text.Trim();
            try
            {
                ProcessWithIndeterminateProgress(delegate
                {
                    Group.Save();
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgRanges_Resize(object sender, EventArgs e)
        {
            ConfigurationMgrLocal.resizeDataGridCols(dgRanges, new bool[] { false, false });
        }

        private void GroupDetailForm_Activated(object sender, EventArgs e)
        {
            // Reloads after GroupChannelRangeForm closes, so new and edited ranges show.
            PopulateRanges();
        }
    }
}
