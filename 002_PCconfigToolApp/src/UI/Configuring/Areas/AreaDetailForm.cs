/*
 * Form that creates a new area or edits an existing one, driven by whether
 * ConfigurationMgr.CurrentArea is set. On load it picks one of three layouts. A load-shed area
 * with demand response shows only the description and a triggers button. An existing area adds the
 * schedule list, navigation and OK. A new area gets Save and Cancel. Save creates the area with
 * the chosen schedule and switches to the existing-area layout, so the next OK runs the edit path.
 * OK saves the description and swaps the schedule, then returns to the area list. Both paths run
 * Validate first and stay on the form if the LumaCAN message is lost.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.UserControls;

namespace PCconfigToolApp.UI.Configuring.Areas
{
    public partial class AreaDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        ///    Constructor
        /// </summary>
        public AreaDetailForm()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Resource strings replace the designer's captions, and Save is shown as OK as well.
            lblAreaDetails.Text = ConfigResources.AreaDetails;
            lblDescription.Text = CommonResources.Description;
            lblSchedule.Text = ControlResources.Schedule;

            btnBackToAreas.Text = CommonResources.OK;
            btnSave.Text = CommonResources.OK;
            btnCancel.Text = CommonResources.Cancel;

            // Runs after InitializeComponent, so this limit of 50 replaces the designer's 32657.
            tbDescription.MaxLength = 50;
            tbDescription.Refresh();
        }

        /// <summary>
        ///    Let the user choose a schedule.
        /// </summary>
        private void AreaDetailForm_Load(object sender, EventArgs e)
        {
            // In the load-shed layout PopulateSchedules is never called, so the schedule list
            // stays empty and is hidden along with its label.
            if ((ConfigurationMgr.CurrentArea != null) && Project.currentProject.isDemandResponseAvailable &&
                ConfigurationMgr.CurrentArea.IsLoadShedArea)
            {
                PopulateArea();

                btnSave.Visible = false;
                btnCancel.Visible = false;
                btnBackToAreas.Visible = true;
                areaNavigationUC1.Visible = false;
                domainUpDownSchedule.Visible = false;
                lblSchedule.Visible = false;
                btnTriggers.Visible = true;
            }
            else
            {
                // Fills the list and preselects the area's current schedule; for a new area
                // nothing is selected, so Validate forces a choice.
                PopulateSchedules();
                btnTriggers.Visible = false;

                if (ConfigurationMgr.CurrentArea != null)
                {
                    PopulateArea();

                    btnSave.Visible = false;
                    btnCancel.Visible = false;
                    btnBackToAreas.Visible = true;
                    areaNavigationUC1.Visible = true;
                }
                else
                {
                    // New area: the OK button and navigation stay hidden until Save has created
                    // the area.
                    btnSave.Visible = true;
                    btnCancel.Visible = true;
                    btnBackToAreas.Visible = false;
                    areaNavigationUC1.Visible = false;
                }
            }
        }

        /// <summary>
        ///    Fill controls with data related to the area.
        /// </summary>
        private void PopulateArea()
        {
            tbDescription.Text = ConfigurationMgr.CurrentArea.Description;
        }

        /// <summary>
        ///    Cancel button click handler.
        /// </summary>
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        ///    Save button click handler.
        /// </summary>
        private void BtnSave_Click(object sender, EventArgs e)
        {
            // Validate shows its own messages, so a failed check just leaves the form as it is.
            if (Validate())
            {
                string description = tbDescription.Text.Trim();

                try
                {
                    // The area work runs inside this delegate; a LumaCANMessageLostException that
                    // escapes the call is handled by the catch below.
                    ProcessWithIndeterminateProgress(delegate
                    {
                        if (Project.currentProject.isDemandResponseAvailable)
                        {
                            // With demand response on, an area created here is never a load-shed
                            // area; otherwise the overload without the flag is used.
                            bool isLoadShedArea = false;
                            ConfigurationMgr.CurrentArea = Area.Create(description, isLoadShedArea);
                        }
                        else
                        {
                            ConfigurationMgr.CurrentArea = Area.Create(description);
                        }

                        // SelectedIndex is not -1 here, because CurrentArea was null during
                        // Validate, which made the schedule a required field.
                        HandheldUpDownItem hdui =
                            (HandheldUpDownItem) (domainUpDownSchedule.Items[domainUpDownSchedule.SelectedIndex]);
                        Schedule schedule = (Schedule) (hdui.ObjectKey);
                        ConfigurationMgr.CurrentArea.AssignSchedule(schedule);
                    });
                }
                    //The user closed the lumaCAN window when the app tried to create a new area on the lumacan
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                    return;
                }

                // Switches to the existing-area layout; CurrentArea is now set, so the next OK
                // click goes through BtnBackToAreas_Click.
                lblSchedule.Visible = true;
                btnSave.Visible = false;
                btnCancel.Visible = false;
                btnBackToAreas.Visible = true;
                areaNavigationUC1.Visible = true;
            }
        }

        /// <summary>
        ///    Validate user input.
        /// </summary>
        /// <returns>True if input is valid.</returns>
        private bool Validate()
        {
            bool isValid = true;

            // The duplicate lookup runs for every new area, but for an existing area only when the
            // description changed, so keeping the area's own name passes without a database check.
            if (tbDescription.Text.Trim().Length == 0)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(string.Format(CommonResources.FieldRequired, CommonResources.Description),
                    CommonResources.Required, MessageBoxButtons.OK, MessageBoxIcon.Stop, 
                    MessageBoxDefaultButton.Button1);
                isValid = false;
            }            
            else if ((ConfigurationMgr.CurrentArea == null &&
                      DBMgr.IsDuplicate("Area", "AreaDescription", tbDescription.Text.Trim()))
                     ||
                     (ConfigurationMgr.CurrentArea != null &&
                      ConfigurationMgr.CurrentArea.Description != tbDescription.Text.Trim() &&
                      DBMgr.IsDuplicate("Area", "AreaDescription", tbDescription.Text.Trim())))
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(string.Format(CommonResources.RecordWithValueAlreadyExists_An, "area"), string.Empty,
                    MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                isValid = false;
            }

            // A schedule is required unless the area exists and is a load-shed area with demand
            // response available.
            if ((ConfigurationMgr.CurrentArea == null) ||
                (Project.currentProject.isDemandResponseAvailable && ConfigurationMgr.CurrentArea.IsLoadShedArea) ==
                false)
            {
                if (domainUpDownSchedule.SelectedIndex == -1)
                {
                    MessageBox.Show(string.Format(CommonResources.FieldRequired, ControlResources.Schedule),
                        CommonResources.Required, MessageBoxButtons.OK, MessageBoxIcon.Stop,
                        MessageBoxDefaultButton.Button1);
                    isValid = false;
                }
            }

            //Don't allow 8 or 8x behavior schedules if there are any non dimming relays assigned.
            if (ConfigurationMgr.CurrentArea != null && !ConfigurationMgr.CurrentArea.IsLoadShedArea)
            {
                // This check runs only when partial on/off is available, a schedule is selected
                // and the area has non-dimming relays assigned.
                if (Project.Current.isPartialOnOffAvailable)
                {
                        if (domainUpDownSchedule.SelectedIndex != -1 &&
                            ConfigurationMgr.CurrentArea.areNonDimmingRelaysAssigned())
                        {
                            HandheldUpDownItem hdui =
                                (HandheldUpDownItem) (domainUpDownSchedule.Items[domainUpDownSchedule.SelectedIndex]);
                            Schedule schedule = (Schedule) (hdui.ObjectKey);

                            if (schedule.UsesPartialOnOffBehavior())
                            {
                                MessageBox.Show(ConfigResources.InvalidPartialOnOffSchedule, string.Empty,
                                    MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                                isValid = false;
                            }
                        }
                }
                
                // A schedule with strict non-dimming behavior is rejected for an area with dimming
                // relays; these relay checks apply only to existing areas.
                if (domainUpDownSchedule.SelectedIndex != -1 &&
                    ConfigurationMgr.CurrentArea.areDimmingRelaysAssigned())
                {
                        HandheldUpDownItem hdui =
                            (HandheldUpDownItem) (domainUpDownSchedule.Items[domainUpDownSchedule.SelectedIndex]);
                        Schedule schedule = (Schedule) (hdui.ObjectKey);

                        if (schedule.UsesStrictNonDimmingBehavior())
                        {
                            MessageBox.Show(
                                "A schedule with Behavior 12 can not be used for an area with dimming relays.", 
                                string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                            isValid = false;
                        }
                }
            }

            // Checks do not stop at the first failure, so one click can show several message
            // boxes.
            return (isValid);
        }

        /// <summary>
        ///    Populate the schedule domain up down from the DB.
        /// </summary>
        private void PopulateSchedules()
        {
            // Item indexes match list order; if the area holds more than one listed schedule, the
            // last match stays selected.
            List<Schedule> schedules = Schedule.GetAllSchedules();

            for (int i = 0; i < schedules.Count; i++)
            {
                Schedule schedule = schedules[i];

                // Each item carries its Schedule as ObjectKey, which both save paths cast back.
                domainUpDownSchedule.Items.Add(new HandheldUpDownItem(schedule, schedule.Description));

                if ((ConfigurationMgr.CurrentArea != null) && ConfigurationMgr.CurrentArea.Schedules.ContainsKey(schedule.Id))
                {
                    domainUpDownSchedule.SelectedIndex = i;
                }
            }
        }

        /// <summary>
        ///    Go back to the main form and clear the AreaForms stack.
        /// </summary>
        public void BtnBackToAreas_Click(object sender, EventArgs e)
        {
            if (Validate())
            {
                // The description is set before the delegate calls Save, so it is stored with the
                // area.
                ConfigurationMgr.CurrentArea.Description = tbDescription.Text.Trim();

                try
                {
                    ProcessWithIndeterminateProgress(delegate
                    {
                        ConfigurationMgr.CurrentArea.Save();

                        // Load-shed areas skip the schedule swap, since their schedule list is
                        // empty.
                        if ((Project.currentProject.isDemandResponseAvailable &&
                             ConfigurationMgr.CurrentArea.IsLoadShedArea) == false)
                        {
                            HandheldUpDownItem hdui =
                                (HandheldUpDownItem) (domainUpDownSchedule.Items[domainUpDownSchedule.SelectedIndex]);
                            Schedule schedule = (Schedule) (hdui.ObjectKey);

                            // An area keeps one schedule here. If the selection differs, the first
                            // existing schedule is unassigned before the new one is assigned.
                            // Reselecting the current schedule changes nothing.
                            if (!ConfigurationMgr.CurrentArea.Schedules.ContainsKey(schedule.Id))
                            {
                                if (ConfigurationMgr.CurrentArea.Schedules.Count > 0)
                                {
                                    ConfigurationMgr.CurrentArea.UnassignSchedule(
                                        ConfigurationMgr.CurrentArea.Schedules.Values[0]);
                                }

                                ConfigurationMgr.CurrentArea.AssignSchedule(schedule);
                            }
                        }
                    });
                }
                    //The user closed the lumaCAN window when the app tried to update the area on the lumacan
                catch (LumaCANMessageLostException)
                {
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                        MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1);
                    return;
                }

                // The stacked area forms close before a fresh AreaListForm opens.
                ConfigurationMgrLocal.CloseAreaForms();

                AreaListForm alf = new AreaListForm();

                openNewForm(this, alf);
            }
        }

        private void btnTriggers_Click(object sender, EventArgs e)
        {
            // Opens the trigger list the same way OK opens the area list.
            AreaLoadShedTriggerListForm form = new AreaLoadShedTriggerListForm();
            openNewForm(this, form);
        }
    }
}
