/*
 * A dialog for editing one button of a digital switch: its type and a description of up to 50
 * typed characters. The caller sets DigitalSwitch and SwitchButton before showing it, because the
 * Load handler reads both to fill the labels, the description and the type list. Changing the type
 * can rewrite a default English description, using prevSelectedDevType to remember the type shown
 * before. Save copies the edits into SwitchButton, saves it behind a progress indicator, clears
 * DigitalSwitch.Buttons and closes. Cancel closes without touching either object.
 */
using System;
using System.Globalization;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// The base form supplies the logo picture box and ProcessWithIndeterminateProgress, which this
    /// form uses.
    /// </summary>
    public class DigitalSwitchButtonDetailForm : PCconfigToolBaseForm
    {
        /// <summary>
        /// Container built in InitializeComponent and released by Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Label lblDigitalSwitchButtonDetails;
        private Label lblButtonNumber;
        private Label lblDescription;
        private PCconfigToolBaseTextBox tbDescription;
        private Button btnSave;
        private Button btnCancel;
        private BindingSource bindingSourceRelaysGroups;
        /// <summary>
        /// Read-only, so the user can only step through listed items. Each item is a
        /// HandheldUpDownItem whose ShortKey is a DeviceType cast to short.
        /// </summary>
        private DomainUpDown domainUpDownType;
        private Label lblType;
        //--------------------------------------------------------------------
        // Previously selected device type.
        //--------------------------------------------------------------------
        private int prevSelectedDevType;

        /// <summary>
        /// Frees the designer container only on explicit disposal, then lets the base form release
        /// its own resources.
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
        /// Designer layout. The placeholder texts set here, such as the button number, are replaced
        /// by the constructor and the Load handler. The SetChildIndex calls run last to first, so
        /// the inherited logo ends up in front.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            lblDigitalSwitchButtonDetails = new Label();
            lblButtonNumber = new Label();
            lblDescription = new Label();
            tbDescription = new PCconfigToolBaseTextBox();
            btnSave = new Button();
            btnCancel = new Button();
            bindingSourceRelaysGroups = new BindingSource(components);
            domainUpDownType = new DomainUpDown();
            lblType = new Label();
            ((System.ComponentModel.ISupportInitialize)(pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceRelaysGroups)).BeginInit();
            SuspendLayout();
            //
            // lblDigitalSwitchButtonDetails
            //
            lblDigitalSwitchButtonDetails.Anchor = ((AnchorStyles)((AnchorStyles.Top)));
            lblDigitalSwitchButtonDetails.Font = new System.Drawing.Font("Tahoma", (float)(12F), ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold))));
            lblDigitalSwitchButtonDetails.Location = new System.Drawing.Point(121, 112);
            lblDigitalSwitchButtonDetails.Name = "lblDigitalSwitchButtonDetails";
            lblDigitalSwitchButtonDetails.Size = new System.Drawing.Size(336, 26);
            lblDigitalSwitchButtonDetails.TabIndex = 12;
            lblDigitalSwitchButtonDetails.Text = "Digital Switch Button Details";
            //
            // lblButtonNumber
            //
            lblButtonNumber.Location = new System.Drawing.Point(120, 172);
            lblButtonNumber.Name = "lblButtonNumber";
            lblButtonNumber.Size = new System.Drawing.Size(88, 26);
            lblButtonNumber.TabIndex = 11;
            lblButtonNumber.Text = "Button #: 3";
            //
            // lblDescription
            //
            lblDescription.Location = new System.Drawing.Point(118, 237);
            lblDescription.Name = "lblDescription";
            lblDescription.Size = new System.Drawing.Size(74, 20);
            lblDescription.TabIndex = 10;
            lblDescription.Text = "Description";
            //
            // tbDescription
            //
            tbDescription.Location = new System.Drawing.Point(190, 237);
            tbDescription.Multiline = true;
            tbDescription.Name = "tbDescription";
            tbDescription.NumericEntryOnly = false;
            tbDescription.Size = new System.Drawing.Size(245, 59);
            tbDescription.TabIndex = 1;
            //
            // btnSave
            //
            btnSave.Location = new System.Drawing.Point(305, 321);
            btnSave.Name = "btnSave";
            btnSave.Size = new System.Drawing.Size(60, 20);
            btnSave.TabIndex = 2;
            btnSave.Text = "Save";
            btnSave.Click += new EventHandler(BtnSave_Click);
            //
            // btnCancel
            //
            btnCancel.Location = new System.Drawing.Point(365, 321);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new System.Drawing.Size(60, 20);
            btnCancel.TabIndex = 3;
            btnCancel.Text = "Cancel";
            btnCancel.Click += new EventHandler(BtnCancel_Click);
            //
            // domainUpDownType
            //
            domainUpDownType.Location = new System.Drawing.Point(190, 201);
            domainUpDownType.Name = "domainUpDownType";
            domainUpDownType.ReadOnly = true;
            domainUpDownType.Size = new System.Drawing.Size(214, 20);
            domainUpDownType.TabIndex = 0;
            domainUpDownType.SelectedItemChanged += new EventHandler(domainUpDownType_SelectedItemChanged);
            //
            // lblType
            //
            lblType.Location = new System.Drawing.Point(118, 205);
            lblType.Name = "lblType";
            lblType.Size = new System.Drawing.Size(66, 20);
            lblType.TabIndex = 9;
            lblType.Text = "Type";
            //
            // DigitalSwitchButtonDetailForm
            //
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new System.Drawing.Size(578, 514);
            Controls.Add(lblType);
            Controls.Add(lblDigitalSwitchButtonDetails);
            Controls.Add(lblButtonNumber);
            Controls.Add(domainUpDownType);
            Controls.Add(tbDescription);
            Controls.Add(btnSave);
            Controls.Add(lblDescription);
            Controls.Add(btnCancel);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DigitalSwitchButtonDetailForm";
            ShowIcon = false;
            SizeGripStyle = SizeGripStyle.Show;
            Text = "";
            Load += new EventHandler(DigitalSwitchButtonDetailForm_Load);
            Controls.SetChildIndex(btnCancel, 0);
            Controls.SetChildIndex(lblDescription, 0);
            Controls.SetChildIndex(btnSave, 0);
            Controls.SetChildIndex(tbDescription, 0);
            Controls.SetChildIndex(domainUpDownType, 0);
            Controls.SetChildIndex(lblButtonNumber, 0);
            Controls.SetChildIndex(lblDigitalSwitchButtonDetails, 0);
            Controls.SetChildIndex(lblType, 0);
            Controls.SetChildIndex(pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(bindingSourceRelaysGroups)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        //--------------------------------------------------------------------
        // Constructor
        //--------------------------------------------------------------------
        public DigitalSwitchButtonDetailForm()
        {
            // Must run first, since it creates the controls the next lines relabel.
            InitializeComponent();

            lblDescription.Text = CommonResources.Description;
            btnSave.Text = CommonResources.OK;
            btnCancel.Text = CommonResources.Cancel;
            // Caps typed input at 50 characters. Text assigned in code, such as the trimmed
            // description in Load, is not cut by this limit.
            tbDescription.MaxLength = 50;
        }

        //--------------------------------------------------------------------
        // Digital Switch that owns the button.
        //--------------------------------------------------------------------
        public DigitalSwitch DigitalSwitch {get; set;}

        //--------------------------------------------------------------------
        // Switch button that we're currently editing.
        //--------------------------------------------------------------------
        public SwitchButton SwitchButton {get; set;}

        //--------------------------------------------------------------------
        // Form_Load
        //--------------------------------------------------------------------
        private void DigitalSwitchButtonDetailForm_Load(object sender, EventArgs e)
        {
            //----------------------------------------------------------------
            // Display the name of the form.
            //----------------------------------------------------------------
            lblDigitalSwitchButtonDetails.Text = "0:" + DigitalSwitch.NodeId + " " +
                                                 ConfigResources.DigitalSwitchButtonDetails;

            //----------------------------------------------------------------
            // Display the description of the button we're working with.
            //----------------------------------------------------------------
            lblButtonNumber.Text = ConfigResources.ButtonNumber + ": " + SwitchButton.Number;

            //----------------------------------------------------------------
            // Type and Description
            //----------------------------------------------------------------
            tbDescription.Text = SwitchButton.Description.Trim();

            // The description is filled before any item is selected. Setting SelectedIndex raises
            // SelectedItemChanged, and that handler decides whether to replace the text from what
            // is already there. A KeySwitchButton gets a one-entry list, so its type cannot be
            // changed. Every other type gets the five-entry list.
            if (SwitchButton.Type == DeviceType.KeySwitchButton)
            {
                //------------------------------------------------------------
                // KeySwichButton.
                //------------------------------------------------------------
                domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.KeySwitchButton,
                                                                  ConfigResources.KeySwitchButton));

                //------------------------------------------------------------
                // Select it.
                //------------------------------------------------------------
                domainUpDownType.SelectedIndex = 0;
            }
            else
            {
                //------------------------------------------------------------
                // All the other types of Switch Buttons.
                //------------------------------------------------------------
                PopulateSwitchTypes();

                //------------------------------------------------------------
                // Set the type based on the current value.
                //------------------------------------------------------------
                if (SwitchButton.Type == DeviceType.MomentaryDSButton)
                {
                    // These indexes must follow the order in which PopulateSwitchTypes adds items.
                    // Momentary is index 0 and OffOnly is index 4.
                    domainUpDownType.SelectedIndex = 0;
                }
                else if (SwitchButton.Type == DeviceType.OnOnlyDSButton)
                {
                    domainUpDownType.SelectedIndex = 1;
                }
                else if (SwitchButton.Type == DeviceType.BrightenDSButton)
                {
                    domainUpDownType.SelectedIndex = 2;
                }
                else if (SwitchButton.Type == DeviceType.DimDSButton)
                {
                    domainUpDownType.SelectedIndex = 3;
                }
                else if (SwitchButton.Type == DeviceType.OffOnlyDSButton)
                {
                    domainUpDownType.SelectedIndex = 4;
                }
            }
        }

        //--------------------------------------------------------------------
        // Cancel button
        //--------------------------------------------------------------------
        private void BtnCancel_Click(object sender, EventArgs e)
        {
            // Closing here writes nothing back, so SwitchButton and DigitalSwitch keep their prior
            // state.
            Close();
        }

        //--------------------------------------------------------------------
        // OK button pushed.
        //--------------------------------------------------------------------
        private void BtnSave_Click(object sender, EventArgs e)
        {
            //----------------------------------------------------------------
            // Assign the Description.
            //----------------------------------------------------------------
            SwitchButton.Description = tbDescription.Text.Trim();
            // Recorded before Type is overwritten below. Reversing the two lines would make
            // PreviousType equal the new type.
            SwitchButton.PreviousType = SwitchButton.Type;

            //----------------------------------------------------------------
            // Get the selected switch button type.
            //----------------------------------------------------------------
            HandheldUpDownItem item = (HandheldUpDownItem) domainUpDownType.Items[domainUpDownType.SelectedIndex];
            // Reverses the short cast made when the item was added, turning ShortKey back into a
            // DeviceType.
            SwitchButton.Type = (DeviceType) item.ShortKey;

            //----------------------------------------------------------------
            // Save to the database.
            //----------------------------------------------------------------
            try
            {
                // The save runs inside the base form's progress wrapper. A
                // LumaCANMessageLostException that escapes it is handled below.
                ProcessWithIndeterminateProgress(() => { SwitchButton.Save(); });
            }
            catch (LumaCANMessageLostException)
            {
                //------------------------------------------------------------
                // Show the message box to the user.
                //------------------------------------------------------------
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                // SwitchButton already holds the new description and type in memory at this point,
                // even though the save failed.
                MessageBox.Show(ConfigurationMgr.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                                MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                // Returns with the form still open and DigitalSwitch.Buttons untouched, so the
                // user can try again or cancel.
                return;
            }

            //----------------------------------------------------------------
            // Override the buttons associated with the switch.
            //----------------------------------------------------------------
            DigitalSwitch.Buttons = null; //--> Re-Read from database.

            //----------------------------------------------------------------
            // Close the form.
            //----------------------------------------------------------------
            Close();
        }

        /// <summary>
        /// The order of these five Add calls sets the indexes that the Load handler selects by
        /// number.
        /// </summary>
        private void PopulateSwitchTypes()
        {
            domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.MomentaryDSButton,
                                                              ConfigResources.MomentaryDSButton));
            domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.OnOnlyDSButton,
                                                              ConfigResources.OnOnlyDSButton));
            domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.BrightenDSButton,
                                                              ConfigResources.BrightenDSButton));
            domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.DimDSButton,
                                                              ConfigResources.DimDSButton));
            domainUpDownType.Items.Add(new HandheldUpDownItem((short) DeviceType.OffOnlyDSButton,
                                                              ConfigResources.OffOnlyDSButton));
        }

        /// <summary>
        /// Auto-names the button when the description is empty or still equals the default for the
        /// previously shown type. The default is the English type text followed directly by "Button
        /// " and the number. For example, moving button 3 from Dim to Brighten turns the Dim text
        /// plus "Button 3" into the Brighten text plus "Button 3". A description the user has
        /// edited is left alone.
        /// </summary>
        private void domainUpDownType_SelectedItemChanged(object sender, EventArgs e)
        {
            var item = (HandheldUpDownItem) domainUpDownType.Items[domainUpDownType.SelectedIndex];

            // On the first change prevSelectedDevType is still 0, so the text is compared against
            // the entry for key 0.
            if ((tbDescription.Text == "") ||
                (tbDescription.Text.Trim() == ConfigurationMgr.EnglishDeviceTypeDesc[prevSelectedDevType] +
                            "Button " + SwitchButton.Number))
            {
                // The replacement is made only under the en-US culture. Elsewhere the text is
                // kept, though the remembered type still advances.
                if (CultureInfo.CurrentCulture.Name == "en-US")
                {
                    tbDescription.Text = ConfigurationMgr.EnglishDeviceTypeDesc[item.ShortKey] + "Button " +
                                         SwitchButton.Number;
                }
            }

            // Saved after the comparison, so the next change checks the text against this type's
            // default.
            prevSelectedDevType = item.ShortKey;
        }
    }
}
