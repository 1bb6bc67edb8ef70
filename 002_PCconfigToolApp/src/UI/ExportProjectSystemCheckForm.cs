/*
 * Borderless dialog shown during project export that lists the validation errors gathered by
 * ConfigurationMgr and lets the user cancel or continue. The result is handed to the
 * ExportProjectForm taken from KeypadMgr.OpenForms when this form is constructed. cancelExport
 * starts true, so every close except a confirmed Continue cancels the export. The Closing handler
 * calls exactly one of cancelExport or continueExport on the export form.
 */
namespace PCconfigToolApp.UI
{
    using PrinoNo;
    using PCconfigToolApp.Entities;
    using PCconfigToolApp.UI;
    using PCconfigToolApp.UI.Base;
    using PCconfigToolApp.UI.StringResources;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public partial class ExportProjectSystemCheckForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// The field initializer runs at construction, so ExportProjectForm must already be open
        /// under this key. Load and Closing both dereference this field.
        /// </summary>
        public ExportProjectForm exportForm = (ExportProjectForm) KeypadMgr.OpenForms["ExportProjectForm"];
        private bool cancelExport = true;

        public ExportProjectSystemCheckForm()
        {
            this.InitializeComponent();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.cancelExport = true;
            base.Close();
        }

        private void btnContinue_Click(object sender, EventArgs e)
        {
            // No is the default button, and answering No leaves the dialog open with the export
            // still set to cancel.
            DialogResult result = MessageBox.Show(CommonResources.ConfirmQuestion, string.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button2);
            if (result == DialogResult.Yes)
            {
                this.lblWarning.Visible = true;
                MessageBox.Show("To add missing nodes to the project please perform a network inventory.");
                // Cleared before Close so the Closing handler continues the export instead of
                // cancelling it.
                this.cancelExport = false;
                // Each relay panel is compared against every detected address by NodeId and
                // Subnet. A panel matched by several addresses is passed to
                // relayTypeUpdateForExport once per match.
                using (List<RelayPanel>.Enumerator enumerator = RelayPanel.GetAllRelayPanels().GetEnumerator())
                {
                    while (enumerator.MoveNext())
                    {
                        RelayPanel relay = enumerator.Current;
                        foreach (LumaCanAddress address in ConfigurationMgr.allDetectedMpus)
                        {
                            if ((address.NodeId == relay.NodeId) && (address.Subnet == relay.Subnet))
                            {
                                ConfigurationMgr.relayTypeUpdateForExport(relay);
                            }
                        }
                    }
                }
                base.Close();
            }
        }

        private void displayValidationErrors()
        {
            List<string> strList = new List<string>();
            strList.AddRange(ConfigurationMgr.missingAndMismatchedNodes);
            strList.AddRange(ConfigurationMgr.relayErrors);
            // Missing and mismatched node messages come first, then relay errors. The strings are
            // wrapped so the grid can bind to the wrapper's strValue property.
            this.bindingSourceValidationErrors.DataSource = StringListWrapperForDG.GetStringList(strList);
            DataGridTableStyle dataGridTableStyle = new DataGridTableStyle {
                MappingName = "StringListWrapperForDG"
            };
            DataGridTextBoxColumn column1 = new DataGridTextBoxColumn {
                MappingName = "strValue",
                HeaderText = CommonResources.Error,
                Width = 0x113
            };
            dataGridTableStyle.GridColumnStyles.Add(column1);
            // Cleared before adding so a repeated call does not stack table styles. Width 0x113 is
            // 275 pixels.
            this.dgValidationErrorsList.TableStyles.Clear();
            this.dgValidationErrorsList.TableStyles.Add(dataGridTableStyle);
        }

        private void ExportProjectSystemCheckForm_Closing(object sender, CancelEventArgs e)
        {
            if (this.cancelExport)
            {
                this.exportForm.cancelExport();
            }
            else
            {
                this.exportForm.continueExport();
            }
        }

        private void ExportProjectSystemCheckForm_Load(object sender, EventArgs e)
        {
            // The designer's placeholder texts are replaced from resources at load time, after
            // exportForm is available for the project name.
            this.lblExportingProject.Text = ConfigResources.ExportSysCheckFailure;
            this.lblProjectName.Text = ConfigResources.Project + ": " + this.exportForm.projectToExport.Name;
            this.displayValidationErrors();
            this.btnContinue.Text = CommonResources.Continue;
            this.btnCancel.Text = CommonResources.Cancel;
        }
    }
}
