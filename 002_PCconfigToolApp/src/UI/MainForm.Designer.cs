using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace PCconfigToolApp.UI {
public partial class MainForm
        {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.mainMenuToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.projectToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.configurationToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.areasToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.InputsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.GroupsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.PanelsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.systemDefaultsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.timingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.schedulesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.calendarsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.clockToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.settingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.languageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelIndeterminateProgress
            // 
            this.panelIndeterminateProgress.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.panelIndeterminateProgress.Location = new System.Drawing.Point(0, 3);
            this.panelIndeterminateProgress.Size = new System.Drawing.Size(389, 29);
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.Location = new System.Drawing.Point(0, 24);
            this.pictureBoxLogo.Size = new System.Drawing.Size(592, 89);
            this.pictureBoxLogo.Visible = false;
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mainMenuToolStripMenuItem,
            this.configurationToolStripMenuItem,
            this.timingToolStripMenuItem,
            this.settingsToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(592, 24);
            this.menuStrip1.TabIndex = 10;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // mainMenuToolStripMenuItem
            // 
            this.mainMenuToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.projectToolStripMenuItem,
            this.exitToolStripMenuItem});
            this.mainMenuToolStripMenuItem.Name = "mainMenuToolStripMenuItem";
            this.mainMenuToolStripMenuItem.Size = new System.Drawing.Size(53, 20);
            this.mainMenuToolStripMenuItem.Text = "Project";
            // 
            // projectToolStripMenuItem
            // 
            this.projectToolStripMenuItem.Name = "projectToolStripMenuItem";
            this.projectToolStripMenuItem.Size = new System.Drawing.Size(135, 22);
            this.projectToolStripMenuItem.Text = "Maintenance";
            this.projectToolStripMenuItem.Click += new System.EventHandler(this.projectToolStripMenuItem_Click);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(135, 22);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // configurationToolStripMenuItem
            // 
            this.configurationToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.areasToolStripMenuItem1,
            this.InputsToolStripMenuItem,
            this.GroupsToolStripMenuItem,
            this.PanelsToolStripMenuItem,
            this.systemDefaultsToolStripMenuItem,
            this.ToolsToolStripMenuItem});
            this.configurationToolStripMenuItem.Name = "configurationToolStripMenuItem";
            this.configurationToolStripMenuItem.Size = new System.Drawing.Size(66, 20);
            this.configurationToolStripMenuItem.Text = "Configure";
            // 
            // areasToolStripMenuItem1
            // 
            this.areasToolStripMenuItem1.Name = "areasToolStripMenuItem1";
            this.areasToolStripMenuItem1.Size = new System.Drawing.Size(152, 22);
            this.areasToolStripMenuItem1.Text = "Areas";
            this.areasToolStripMenuItem1.MouseEnter += new System.EventHandler(this.areasToolStripMenuItem1_MouseEnter);
            this.areasToolStripMenuItem1.Click += new System.EventHandler(this.areasToolStripMenuItem1_Click);
            // 
            // InputsToolStripMenuItem
            // 
            this.InputsToolStripMenuItem.Name = "InputsToolStripMenuItem";
            this.InputsToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.InputsToolStripMenuItem.Text = "Inputs";
            this.InputsToolStripMenuItem.MouseEnter += new System.EventHandler(this.InputsToolStripMenuItem_MouseEnter);
            this.InputsToolStripMenuItem.Click += new System.EventHandler(this.InputsToolStripMenuItem_Click);
            // 
            // GroupsToolStripMenuItem
            // 
            this.GroupsToolStripMenuItem.Name = "GroupsToolStripMenuItem";
            this.GroupsToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.GroupsToolStripMenuItem.Text = "Groups";
            this.GroupsToolStripMenuItem.MouseEnter += new System.EventHandler(this.GroupsToolStripMenuItem_MouseEnter);
            this.GroupsToolStripMenuItem.Click += new System.EventHandler(this.GroupsToolStripMenuItem_Click);
            // 
            // PanelsToolStripMenuItem
            // 
            this.PanelsToolStripMenuItem.Name = "PanelsToolStripMenuItem";
            this.PanelsToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.PanelsToolStripMenuItem.Text = "Panels";
            this.PanelsToolStripMenuItem.MouseEnter += new System.EventHandler(this.PanelsToolStripMenuItem_MouseEnter);
            this.PanelsToolStripMenuItem.Click += new System.EventHandler(this.PanelsToolStripMenuItem_Click);
            // 
            // systemDefaultsToolStripMenuItem
            // 
            this.systemDefaultsToolStripMenuItem.Name = "systemDefaultsToolStripMenuItem";
            this.systemDefaultsToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.systemDefaultsToolStripMenuItem.Text = "System Defaults";
            this.systemDefaultsToolStripMenuItem.Click += new System.EventHandler(this.systemDefaultsToolStripMenuItem_Click);
            // 
            // ToolsToolStripMenuItem
            // 
            this.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem";
            this.ToolsToolStripMenuItem.Size = new System.Drawing.Size(152, 22);
            this.ToolsToolStripMenuItem.Text = "Tools";
            this.ToolsToolStripMenuItem.Click += new System.EventHandler(this.ToolsStripMenuItem_Click);
            // 
            // timingToolStripMenuItem
            // 
            this.timingToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.schedulesToolStripMenuItem,
            this.calendarsToolStripMenuItem,
            this.clockToolStripMenuItem});
            this.timingToolStripMenuItem.Name = "timingToolStripMenuItem";
            this.timingToolStripMenuItem.Size = new System.Drawing.Size(49, 20);
            this.timingToolStripMenuItem.Text = "Timing";
            // 
            // schedulesToolStripMenuItem
            // 
            this.schedulesToolStripMenuItem.Name = "schedulesToolStripMenuItem";
            this.schedulesToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.schedulesToolStripMenuItem.Text = "Schedules";
            this.schedulesToolStripMenuItem.MouseEnter += new System.EventHandler(this.schedulesToolStripMenuItem_MouseEnter);
            this.schedulesToolStripMenuItem.Click += new System.EventHandler(this.schedulesToolStripMenuItem_Click);
            // 
            // calendarsToolStripMenuItem
            // 
            this.calendarsToolStripMenuItem.Name = "calendarsToolStripMenuItem";
            this.calendarsToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.calendarsToolStripMenuItem.Text = "Calendars";
            this.calendarsToolStripMenuItem.MouseEnter += new System.EventHandler(this.calendarsToolStripMenuItem_MouseEnter);
            this.calendarsToolStripMenuItem.Click += new System.EventHandler(this.calendarsToolStripMenuItem_Click);
            // 
            // clockToolStripMenuItem
            // 
            this.clockToolStripMenuItem.Name = "clockToolStripMenuItem";
            this.clockToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.clockToolStripMenuItem.Text = "Clock";
            this.clockToolStripMenuItem.Click += new System.EventHandler(this.clockToolStripMenuItem_Click);
            // 
            // settingsToolStripMenuItem
            // 
            this.settingsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.languageToolStripMenuItem,
            this.aboutToolStripMenuItem});
            this.settingsToolStripMenuItem.Name = "settingsToolStripMenuItem";
            this.settingsToolStripMenuItem.Size = new System.Drawing.Size(58, 20);
            this.settingsToolStripMenuItem.Text = "Settings";
            // 
            // languageToolStripMenuItem
            // 
            this.languageToolStripMenuItem.Name = "languageToolStripMenuItem";
            this.languageToolStripMenuItem.Size = new System.Drawing.Size(121, 22);
            this.languageToolStripMenuItem.Text = "Language";
            this.languageToolStripMenuItem.Click += new System.EventHandler(this.languageToolStripMenuItem_Click);
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(121, 22);
            this.aboutToolStripMenuItem.Text = "About";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = false;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(202)))), ((int)(((byte)(225)))), ((int)(((byte)(255)))));
            this.CausesValidation = false;
            this.ClientSize = new System.Drawing.Size(592, 596);
            this.Controls.Add(this.menuStrip1);
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.IsMdiContainer = true;
            this.MainMenuStrip = this.menuStrip1;
            this.MinimumSize = new System.Drawing.Size(600, 620);
            this.Name = "MainForm";
            this.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "LandeNor Visual Programmer";
            this.TopMost = false;
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.MdiChildActivate += new System.EventHandler(this.MainForm_MdiChildActivate);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Controls.SetChildIndex(this.menuStrip1, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

            }
        #endregion

        private MenuStrip menuStrip1;
        private ToolStripMenuItem mainMenuToolStripMenuItem;
        private ToolStripMenuItem projectToolStripMenuItem;
        private ToolStripMenuItem configurationToolStripMenuItem;
        private ToolStripMenuItem timingToolStripMenuItem;
        private ToolStripMenuItem ToolsToolStripMenuItem;

        private ToolStripMenuItem PanelsToolStripMenuItem;

        private ToolStripMenuItem InputsToolStripMenuItem;
        private ToolStripMenuItem GroupsToolStripMenuItem;
        private ToolStripMenuItem systemDefaultsToolStripMenuItem;

        private ToolStripMenuItem settingsToolStripMenuItem;
        private ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem languageToolStripMenuItem;

        private System.Windows.Forms.ToolStripMenuItem schedulesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem calendarsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem areasToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem clockToolStripMenuItem;
        }
    }
