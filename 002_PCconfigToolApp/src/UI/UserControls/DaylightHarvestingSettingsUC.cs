/*
 * Windows Forms control that edits a photocell's daylight harvesting settings: speed, no-blink
 * mode, guard band and target level. Each up-down list holds HandheldUpDownItem entries whose
 * ShortKey carries a numeric value and whose Text is shown to the user. The speed and no-blink
 * lists are read-only, so the user can only pick from them. Guard and target level can be typed
 * into, so their TextChanged handlers set a dirty flag, and their Validating handlers check the
 * text only when that flag is set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PCconfigToolApp.UI.UserControls
{
    /// <summary>
    /// Exposes its up-down controls and change flags as public members so that the owning form can
    /// load and read the values.
    /// </summary>
    public class DaylightHarvestingSettingsUC : PCconfigToolBaseUserControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Public so the host can set and read the current items.
        /// </summary>
        public System.Windows.Forms.DomainUpDown domainUpDownNoBlink;
        public System.Windows.Forms.DomainUpDown domainUpDownTargetLevel;
        public System.Windows.Forms.DomainUpDown domainUpDownGuard;
        public System.Windows.Forms.DomainUpDown domainUpDownDHSpeed;
        public System.Windows.Forms.Label lblArtificialZero;
        public System.Windows.Forms.Label lblTargetLevel;
        public System.Windows.Forms.Label lblDeadBand;
        public System.Windows.Forms.Label lblDaylightHarvestingSpeed;

        /// <summary>
        /// Set by any text change and cleared after a successful validation, so an unchanged value
        /// is not checked again.
        /// </summary>
        bool isGuardChanged = false;
        bool isTargetLevelChanged = false;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Frees the designer's components container only on an explicit dispose, then lets the
            // base control dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.domainUpDownNoBlink = new System.Windows.Forms.DomainUpDown();
            this.lblArtificialZero = new System.Windows.Forms.Label();
            this.domainUpDownTargetLevel = new System.Windows.Forms.DomainUpDown();
            this.lblTargetLevel = new System.Windows.Forms.Label();
            this.domainUpDownGuard = new System.Windows.Forms.DomainUpDown();
            this.lblDeadBand = new System.Windows.Forms.Label();
            this.domainUpDownDHSpeed = new System.Windows.Forms.DomainUpDown();
            this.lblDaylightHarvestingSpeed = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // domainUpDownNoBlink
            // 
            this.domainUpDownNoBlink.Location = new System.Drawing.Point(195, 52);
            this.domainUpDownNoBlink.Name = "domainUpDownNoBlink";
            this.domainUpDownNoBlink.ReadOnly = true;
            this.domainUpDownNoBlink.Size = new System.Drawing.Size(101, 24);
            this.domainUpDownNoBlink.TabIndex = 2;
            this.domainUpDownNoBlink.Text = "Disabled";
            // 
            // lblArtificialZero
            // 
            this.lblArtificialZero.Location = new System.Drawing.Point(5, 56);
            this.lblArtificialZero.Name = "lblArtificialZero";
            this.lblArtificialZero.Size = new System.Drawing.Size(184, 20);
            this.lblArtificialZero.Text = "No Blink Configuration";
            // 
            // domainUpDownTargetLevel
            // 
            this.domainUpDownTargetLevel.Location = new System.Drawing.Point(195, 78);
            this.domainUpDownTargetLevel.Name = "domainUpDownTargetLevel";
            this.domainUpDownTargetLevel.Size = new System.Drawing.Size(102, 24);
            this.domainUpDownTargetLevel.TabIndex = 3;
            this.domainUpDownTargetLevel.Text = "50%";
            this.domainUpDownTargetLevel.Visible = false;
            this.domainUpDownTargetLevel.TextChanged += new System.EventHandler(this.domainUpDownTargetLevel_TextChanged);
            this.domainUpDownTargetLevel.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownTargetLevel_Validating);
            // 
            // lblTargetLevel
            // 
            this.lblTargetLevel.Location = new System.Drawing.Point(5, 81);
            this.lblTargetLevel.Name = "lblTargetLevel";
            this.lblTargetLevel.Size = new System.Drawing.Size(184, 20);
            this.lblTargetLevel.Text = "Target Level";
            this.lblTargetLevel.Visible = false;
            // 
            // domainUpDownGuard
            // 
            this.domainUpDownGuard.Location = new System.Drawing.Point(195, 26);
            this.domainUpDownGuard.Name = "domainUpDownGuard";
            this.domainUpDownGuard.Size = new System.Drawing.Size(102, 24);
            this.domainUpDownGuard.TabIndex = 1;
            this.domainUpDownGuard.Text = "10%";
            this.domainUpDownGuard.TextChanged += new System.EventHandler(this.domainUpDownGuard_TextChanged);
            this.domainUpDownGuard.Validating += new System.ComponentModel.CancelEventHandler(this.domainUpDownGuard_Validating);
            // 
            // lblDeadBand
            // 
            this.lblDeadBand.Location = new System.Drawing.Point(5, 29);
            this.lblDeadBand.Name = "lblDeadBand";
            this.lblDeadBand.Size = new System.Drawing.Size(184, 20);
            this.lblDeadBand.Text = "Guard/Dead Band";
            // 
            // domainUpDownDHSpeed
            // 
            this.domainUpDownDHSpeed.Location = new System.Drawing.Point(195, 0);
            this.domainUpDownDHSpeed.Name = "domainUpDownDHSpeed";
            this.domainUpDownDHSpeed.ReadOnly = true;
            this.domainUpDownDHSpeed.Size = new System.Drawing.Size(102, 24);
            this.domainUpDownDHSpeed.TabIndex = 0;
            this.domainUpDownDHSpeed.Text = "Slow";
            // 
            // lblDaylightHarvestingSpeed
            // 
            this.lblDaylightHarvestingSpeed.Location = new System.Drawing.Point(5, 2);
            this.lblDaylightHarvestingSpeed.Name = "lblDaylightHarvestingSpeed";
            this.lblDaylightHarvestingSpeed.Size = new System.Drawing.Size(184, 20);
            this.lblDaylightHarvestingSpeed.Text = "Daylight Havesting Speed";
            // 
            // DaylightHarvestingSettingsUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.domainUpDownNoBlink);
            this.Controls.Add(this.lblArtificialZero);
            this.Controls.Add(this.domainUpDownTargetLevel);
            this.Controls.Add(this.lblTargetLevel);
            this.Controls.Add(this.domainUpDownGuard);
            this.Controls.Add(this.lblDeadBand);
            this.Controls.Add(this.domainUpDownDHSpeed);
            this.Controls.Add(this.lblDaylightHarvestingSpeed);
            this.Name = "DaylightHarvestingSettingsUC";
            this.Size = new System.Drawing.Size(300, 104);
            this.ResumeLayout(false);

        }

        #endregion
        #region Properties
        /// <summary>
        /// Public access to the change flags, so the owner can clear them after loading values in
        /// code.
        /// </summary>
        public bool guardChanged
        {
            get { return isGuardChanged; }
            set { isGuardChanged = value; }
        }

        public bool TargetLevelChanged
        {
            get { return isTargetLevelChanged; }
            set { isTargetLevelChanged = value; }
        }
        #endregion

        /// <summary>
        /// Builds the designer layout, then replaces the label texts with resource strings and
        /// fills every up-down list.
        /// </summary>
        public DaylightHarvestingSettingsUC()
        {
            // Required for Windows.Forms Class Composition Designer support
            InitializeComponent();

            this.lblDaylightHarvestingSpeed.Text = StringResources.ConfigResources.DaylightHavestingSpeed;
            this.lblDeadBand.Text = StringResources.ConfigResources.DeadBand;
            this.lblArtificialZero.Text = StringResources.ConfigResources.ArtificialZero;
            this.lblTargetLevel.Text = StringResources.ConfigResources.TargetLevel;

            // Daylight Havesting Speed
            domainUpDownDHSpeed.Items.Add(new HandheldUpDownItem()
            {
                ShortKey = 2,
                Text = StringResources.ConfigResources.Slow
            });

            // Speed keys are Slow 2, Fast 1 and Test 0.
            domainUpDownDHSpeed.Items.Add(new HandheldUpDownItem()
            {
                ShortKey = 1,
                Text = StringResources.ConfigResources.Fast
            });
            domainUpDownDHSpeed.Items.Add(new HandheldUpDownItem()
            {
                ShortKey = 0,
                Text = StringResources.CommonResources.Test
            });

            // No Blink 
            domainUpDownNoBlink.Items.Add(new HandheldUpDownItem()
            {
                ShortKey = 1,
                Text = StringResources.ConfigResources.Enabled
            });

            // No-blink keys are Enabled 1 and Disabled 0.
            domainUpDownNoBlink.Items.Add(new HandheldUpDownItem()
            {
                ShortKey = 0,
                Text = StringResources.ConfigResources.Disabled
            });
            // Guard % from 200 down to 2
            for (int i = 1; i <= 199; i++)
            {
                // i from 1 to 199 gives j from 200 down to 2, so the list holds 199 entries and
                // the first one is 200%.
                int j = 201 - i;
                HandheldUpDownItem item = new HandheldUpDownItem()
                {
                    ShortKey = (short)j,
                    Text = (j + "%")
                };
                domainUpDownGuard.Items.Add(item);
            }

            //TFS 6384 Considered internal when used as a photocell in a closed loop 
            for (int i = 0; i <= 95; i++)
            {
                // i from 0 to 95 gives j from 100 down to 5, so there are 96 entries with key and
                // text showing the same percentage.
                int j = 100 - i;
                HandheldUpDownItem item = new HandheldUpDownItem()
                {
                    ShortKey = (short)j,
                    Text = (j + "%")
                };
                domainUpDownTargetLevel.Items.Add(item);
            }
        }

        /// <summary>
        /// When the guard text was changed, it is checked and selected through
        /// ConfigurationMgrLocal, and a failure cancels the event so focus stays on the control.
        /// </summary>
        private void domainUpDownGuard_Validating(object sender, CancelEventArgs e)
        {
            if (isGuardChanged)
            {
                // The error message ends with " 200", the highest guard value in the list.
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownGuard,
                                                StringResources.ConfigResources.InvalidPercentage + " 200");
                if (!e.Cancel)
                {
                    isGuardChanged = false;
                }
            }
        }

        /// <summary>
        /// Any edit, typed or selected, marks the guard value for checking on the next Validating
        /// event.
        /// </summary>
        private void domainUpDownGuard_TextChanged(object sender, EventArgs e)
        {
            isGuardChanged = true;
        }

        /// <summary>
        /// Works the same way as the guard check, with " 100" added to the message, and clears the
        /// flag only when the value passes.
        /// </summary>
        private void domainUpDownTargetLevel_Validating(object sender, CancelEventArgs e)
        {
            if (isTargetLevelChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(domainUpDownTargetLevel,
                                                StringResources.ConfigResources.InvalidPercentage + " 100");
                if (!e.Cancel)
                {
                    isTargetLevelChanged = false;
                }
            }
        }

        /// <summary>
        /// Marks the target level text for checking on the next Validating event.
        /// </summary>
        private void domainUpDownTargetLevel_TextChanged(object sender, EventArgs e)
        {
            isTargetLevelChanged = true;
        }
    }
}
