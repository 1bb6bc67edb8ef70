/*
 * Navigation strip for the clock, calendar and schedule forms. Once placed on a form it stores
 * that form and disables the button that leads back to it. Each navigation button shows the target
 * form if KeypadMgr already lists it as open. Otherwise it opens a new one through openNewForm and
 * closes the hosting form. Save passes the host and the shared lumacan link to
 * CommunicationMgr.saveConfiguration.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Controlling;

namespace PCconfigToolApp.UI.UserControls 
{
    public partial class ControllingNavigationUC : PCconfigToolBaseUserControl
    {
        /// <summary>
        /// Hosting form captured on ParentChanged; every click handler uses it, so the control must
        /// sit directly on a Form.
        /// </summary>
        Form parentForm;

        public ControllingNavigationUC()
        {
            InitializeComponent();

            this.btnClock.Text = StringResources.ControlResources.Clock;
            this.btnSchedules.Text = StringResources.ControlResources.Schedules;
            this.btnCalendar.Text = StringResources.ControlResources.Calendars;
        }
        
        private void ControllingNavigationUC_ParentChanged(object sender, EventArgs e)
        {            
            // The direct cast throws InvalidCastException if the parent is a container such as a
            // panel. A null parent after removal leaves parentForm null.
            parentForm = (Form)this.Parent;

            if (parentForm is SetClockForm)
            {
                btnClock.Enabled = false;
            }

            if (parentForm is CalendarListForm)
            {
                btnCalendar.Enabled = false;                
            }
            else if (parentForm is ScheduleListForm)
            {
                btnSchedules.Enabled = false;                
            }
        }

        private void BtnMain_Click(object sender, EventArgs e)
        {            
            // Reuses an open clock form by its key; unlike the other two buttons it shows the form
            // without focusing it. The current form is closed only when a new form is opened.
            if (KeypadMgr.OpenForms.ContainsKey("SetClockForm"))
            {
                KeypadMgr.OpenForms["SetClockForm"].Show();                
            }
            else
            {
                SetClockForm form = new SetClockForm();
                PCconfigToolBaseUserControl.openNewForm(parentForm, form);
                parentForm.Close();
            }
        }

        private void BtnCalendar_Click(object sender, EventArgs e)
        {
            if (KeypadMgr.OpenForms.ContainsKey("CalendarListForm"))
            {                
                KeypadMgr.OpenForms["CalendarListForm"].Show();
                KeypadMgr.OpenForms["CalendarListForm"].Focus();
            }
            else
            {
                CalendarListForm form = new CalendarListForm();
                PCconfigToolBaseUserControl.openNewForm(parentForm, form);
                parentForm.Close();
            }
        }

        private void BtnSchedules_Click(object sender, EventArgs e)
        {
            if(KeypadMgr.OpenForms.ContainsKey("ScheduleListForm"))
            {                
                KeypadMgr.OpenForms["ScheduleListForm"].Show();
                KeypadMgr.OpenForms["ScheduleListForm"].Focus();
            }
            else
            {
                ScheduleListForm form = new ScheduleListForm();
                PCconfigToolBaseUserControl.openNewForm(parentForm, form);
                parentForm.Close();
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // The host must derive from PCconfigToolBaseForm, or this cast throws.
            CommunicationMgr.saveConfiguration((PCconfigToolBaseForm)parentForm, PCconfigToolBaseForm.lumacan);
        }
    }
}
