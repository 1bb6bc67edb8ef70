/*
 * Provides a strip of five navigation buttons shared by the configuration list forms. When the
 * control is placed on a form, ParentChanged records that form in parentForm and disables the
 * button that leads to it. Each click handler then either brings back a form registered in
 * KeypadMgr.OpenForms under its type name, or builds a new form, passes it to openNewForm and
 * closes parentForm. Clicks therefore depend on ParentChanged having run first.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Configuring;
using PCconfigToolApp.UI.Configuring.Areas;


namespace PCconfigToolApp.UI.UserControls
{
    public partial class ConfigNavigationUC : PCconfigToolBaseUserControl
    {
        public ConfigNavigationUC()
        {
            // InitializeComponent creates the buttons; the resource strings then replace the
            // captions the designer set.
            InitializeComponent();
            btnTools.Text = StringResources.ConfigResources.Tools;
            btnPanels.Text = StringResources.ConfigResources.Panels;
            btnInputs.Text = StringResources.ConfigResources.Inputs;
            btnGroups.Text = StringResources.ConfigResources.Groups;
            btnAreas.Text = StringResources.ConfigResources.Areas;
        }

        private void MainNavigationUC_ParentChanged(object sender, EventArgs e)
        {
            // The cast requires the direct parent to be a Form, and another container would make
            // it throw. When the control is removed, Parent is null, the cast yields null and none
            // of the checks match.
            parentForm = (Form)this.Parent;
            // Only the first matching form type disables its button, and nothing here turns a
            // button back on.
            if (parentForm is ProjectToolsForm)
            {
                btnTools.Enabled = false;
                return;
            }
            if(parentForm is RelayPanelListForm)
            {
                btnPanels.Enabled = false;
                return;
            }
            if (parentForm is InputListForm)
            {
                btnInputs.Enabled = false;
                return;
            }
            if (parentForm is GroupListForm)
            {
                btnGroups.Enabled = false;
                return;
            }
            if (parentForm is AreaListForm)
            {
                btnAreas.Enabled = false;
                return;
            }
        }



        /// <summary>
        /// If a form is registered under "ProjectToolsForm", it is shown and the current form is
        /// only hidden. Otherwise a new ProjectToolsForm opens and the current form closes.
        /// </summary>
        private void BtnTools_Click(object sender, System.EventArgs e)
        {
            if(KeypadMgr.OpenForms.ContainsKey("ProjectToolsForm"))
            {
                parentForm.Hide();
                KeypadMgr.OpenForms["ProjectToolsForm"].Show();
                return;
            }
            ProjectToolsForm configForm = new ProjectToolsForm();
            openNewForm(parentForm, configForm);
            parentForm.Close();
        }

        private void BtnRelayPanels_Click(object sender, System.EventArgs e)
        {
            // Unlike the Tools handler, the current form is neither hidden nor closed here, so
            // both stay open while the registered form gets focus.
            if (KeypadMgr.OpenForms.ContainsKey("RelayPanelListForm"))
            {
                KeypadMgr.OpenForms["RelayPanelListForm"].Show();
                KeypadMgr.OpenForms["RelayPanelListForm"].Focus();
                return;
            }
            RelayPanelListForm relayPanelsForm = new RelayPanelListForm();
            openNewForm(parentForm, relayPanelsForm);
            parentForm.Close();
        }

        private void BtnInputs_Click(object sender, System.EventArgs e)
        {
            if (KeypadMgr.OpenForms.ContainsKey("InputListForm"))
            {
                KeypadMgr.OpenForms["InputListForm"].Show();
                KeypadMgr.OpenForms["InputListForm"].Focus();
                return;
            }
            InputListForm inputForm = new InputListForm();
            openNewForm(parentForm, inputForm);
            parentForm.Close();
        }
        
        private void BtnGroups_Click(object sender, System.EventArgs e)
        {
            if(KeypadMgr.OpenForms.ContainsKey("GroupListForm"))
            {
                KeypadMgr.OpenForms["GroupListForm"].Show();
                KeypadMgr.OpenForms["GroupListForm"].Focus();
                return;
            }
            GroupListForm groupsForm = new GroupListForm();
            openNewForm(parentForm, groupsForm);
            parentForm.Close();
        }

        private void BtnAreas_Click(object sender, System.EventArgs e)
        {
            // No registry lookup here: every click builds a new AreaListForm.
            AreaListForm areasForm = new AreaListForm();
            openNewForm(parentForm, areasForm);
            parentForm.Close();
        }
    }
}
