using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Controlling
{
    /// <summary>
    /// Control Mode Form to Set Clock
    /// </summary>
    public partial class SetClockForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// When true, the form is used while creating a project: navigation is hidden and pressing
        /// Set closes the form.
        /// </summary>
        public bool CreateProjectMode { get; set; }

        /// <summary>
        /// SetClockForm Constructor
        /// </summary>
        public SetClockForm()
        {
            InitializeComponent();
            lblClock.Text = ControlResources.Clock;
        }

        /// <summary>
        /// Controlling Main Form Load Event
        /// </summary>
        /// <param name="sender">ControllingMainForm</param>
        /// <param name="e">EventArgs</param>
        private void ControllingMainForm_Load(object sender, EventArgs e)
        {
            // Sets the text again on load, after the constructor already set it, so the label
            // shows the resource string rather than the designer default.
            lblClock.Text = ControlResources.Clock;
            if (CreateProjectMode)
            {
                controllingNavigationUC1.Visible = false;
                // Subscribed only in project-creation mode, so outside it pressing Set leaves the
                // form open.
                clockUC1.btnSet.Click += new EventHandler(ClockUC_BtnSet_Click);
            }
        }

        private void ClockUC_BtnSet_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// ClockUC Editing Status Change Event
        /// </summary>
        /// <param name="isEditing">IsEditing</param>
        private void ClockUC1_EditingStatusChange(bool isEditing)
        {
            // Navigation is locked while the clock is being edited, so the user cannot leave
            // mid-edit.
            if (isEditing)
            {
                controllingNavigationUC1.Enabled = false;
            }
            else
            {
                controllingNavigationUC1.Enabled = true;
            }
        }

        /// <summary>
        /// ControllingMainForm Closed 
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">eventargs</param>
        private void ControllingMainForm_Closed(object sender, EventArgs e)
        {
            clockUC1.Dispose();
        }
    }
}
