using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.Base;
using System.Threading;
using PCconfigToolApp.Exceptions;
using System.ComponentModel;
using PacketSniffer;
namespace PCconfigToolApp.UI.Base
{
    /// <summary>
    /// Base for every tool window: a logo strip, a modal "please wait" overlay for blocking work,
    /// MDI child placement, the shared CAN connection, and one open instance per form Name.
    /// </summary>
    public class PCconfigToolBaseForm : Form
    {
        #region Constructor and Destructor

        /// <summary>
        /// Statics shared by all forms for the whole process: the adapter probe result and the
        /// single LumaCanNetwork.
        /// </summary>
        public static bool CommReady = false;
        public static bool CommChecked = false;
        public static LumaCanNetwork lumacan;
        public PCconfigToolBaseForm()
        {
            InitializeComponent();

            // Set the base form's BackColor to the light-blue shade
            this.BackColor = ShadeBackcolor;

            // Configure the indeterminate progress panel
            panelIndeterminateProgress.BackColor = Color.OldLace;
            lblPleaseWait.Text = CommonResources.ProcessingPleaseWait;
        }

        #endregion Constructor and Destructor

        #region Private variables

        /// <summary>
        /// This counter is used to provide a simple ellipsis animation while processing in the
        /// primary thread is going on.
        /// </summary>
        private int ellipsisAnimationCount = 0;

        /// <summary>
        /// Set true on the UI thread before the worker starts; cleared only by the worker's finally
        /// block, which ends the wait loop.
        /// </summary>
        private bool showIndeterminateProgress = false;

        private bool throwLostMessageException = false;

        /// <summary>
        /// Set when the form is activated; see openNewForm.
        /// </summary>
        private bool activated = false;

        #endregion Private variables

        #region Protected members

        protected void openNewForm(PCconfigToolBaseForm previousForm, PCconfigToolBaseForm newForm)
        {
            // The child opens inside the main window and fills its client area.
            newForm.MdiParent = KeypadMgr.mainForm;
            newForm.Dock = DockStyle.Fill;

            newForm.Show();

            // Mono raises no Activated on the form below when the focus went back to it before
            // the child closed, and the lists refresh on Activated; not once its window is gone,
            // as when the main window closes.
            previousForm.activated = false;
            newForm.Disposed += delegate
            {
                if (!previousForm.activated && previousForm.IsHandleCreated && previousForm.Visible)
                    previousForm.OnActivated(EventArgs.Empty);
            };
        }

        protected override void OnActivated(EventArgs e)
        {
            activated = true;
            base.OnActivated(e);
        }

        /// <summary>
        /// Mono raises LocationChanged after Load even when Load closed the form, and its MDI
        /// window manager then fails on the closed form's missing parent.
        /// </summary>
        protected override void OnLocationChanged(EventArgs e)
        {
            if (!IsDisposed)
                base.OnLocationChanged(e);
        }

        /// <summary>
        /// This method is used to get the standard shade of blue used as the base-form BackColor
        /// and on many other panels, labels, and tables.
        /// </summary>
        protected Color ShadeBackcolor
        {
            get
            {
                return Color.FromArgb(202, 225, 255);
            }
        }

        /// <summary>
        /// This method is used to get the standard shade of green used as the Add Device
        /// BackColor.
        /// </summary>
        protected static Color ShadeAddDeviceBackcolor
        {
            get
            {
                return Color.FromArgb(216, 239, 203);
            }
        }

        #endregion Protected members

        #region Internals

        internal delegate void IndeterminateProgressDelegate();

        /// <summary>
        /// This method is used to create an "indeterminate progress" mode whereby the form
        /// is darkened and a visible "progress" message and animation are added and displayed.
        /// To employ this method, an app simply needs to construct the desired one-time work
        /// using something like the following example:
        /// 
        /// void workDelegateMethod()
        /// {
        ///     Execute possibly lengthy work...
        /// }
        /// 
        /// Then it execute that with:
        /// 
        /// this.ProcessWithIndeterminateProgress(workDelegateMethod);
        /// </summary>
        /// <param name="workDelegate">A method that will perform one-time work and then exit.</param>
        internal void ProcessWithIndeterminateProgress(IndeterminateProgressDelegate workDelegate)
        {
            // Show the indeterminant progress display.
            showIndeterminateProgress = true;

            // Put the indeterminant progress panel in the middle of the form
            panelIndeterminateBorder.Visible = true;
            panelIndeterminateBorder.BringToFront();
            panelIndeterminateProgress.Visible = true;
            // Paints the overlay right away, because the loop below holds the UI thread and window
            // messages aren't pumped.
            this.Refresh();
                
            Exception workException = null;
            Thread doWork = new Thread(() =>
            {
                try
                {
                    // Execute the current form's work-delegate
                    workDelegate();
                }
                catch (LumaCANMessageLostException)
                {
                    // We don't want to throw within a thread.
                    // Instead, record that the message was lost.
                    throwLostMessageException = true;
                }
                catch (Exception ex)
                {
                    // Any other failure is recorded too and raised on the caller's thread below.
                    workException = ex;
                }
                finally
                {
                    // Stop the indeterminant progress display.
                    showIndeterminateProgress = false;
                }
            });
            
            // A background thread won't keep the process alive if the app exits while work is
            // still running.
            doWork.IsBackground = true;
            doWork.Name = "BaseForm indeterminateProgress thread";
            doWork.Start();

            // Runs on the caller's thread until the worker finishes, whether the work returned or
            // threw. Each pass takes about 500 ms, so the dots cycle 1, 2, 3 every 1.5 s.
            while (showIndeterminateProgress)
            {
                // Update the ellipsisAnimationCounter to a value from 0 to 2
                ellipsisAnimationCount++;

                if (ellipsisAnimationCount == 1)
                {
                    lblPleaseWait.Text = CommonResources.ProcessingPleaseWait + ".";
                }
                else if (ellipsisAnimationCount == 2)
                {
                    lblPleaseWait.Text = CommonResources.ProcessingPleaseWait + "..";
                }
                else
                {
                    lblPleaseWait.Text = CommonResources.ProcessingPleaseWait + "...";
                    // Reset so the next pass shows one dot again.
                    ellipsisAnimationCount = 0;
                }

                // Redraw the animation box
                this.Refresh();

                Thread.Sleep(500);
            }

            // Hide the indeterminant progress display.
            panelIndeterminateBorder.Visible = false;
            panelIndeterminateProgress.Visible = false;
            this.Refresh();

            // A message lost in the worker is raised here, on the caller's thread.
            if (throwLostMessageException)
            {
                throwLostMessageException = false;
                throw new LumaCANMessageLostException();
            }
            if (workException != null)
            {
                throw workException;
            }
        }
        
        #endregion Internals

        private void HandheldBaseForm_Load(object sender, EventArgs e)
        {
            // The adapter is probed only once per process. CommChecked is set even when the probe
            // fails, so later forms never retry.
            if ((CommChecked == false))
            {   
                try
                {
                    Kvaser _checkkvaser = new Kvaser();
                    // A non-negative CHolder counts as an adapter being present. A negative value
                    // or an exception leaves CommReady false.
                    if (_checkkvaser.CHolder >= 0)
                        CommReady = true;
                }
                catch
                {
                    CommReady = false;
                }
            }
            CommChecked = true;
            if (CommReady)
            {
                 this.components = new Container();
                // Only the first form that loads with an adapter creates the connection. Later
                // forms reuse it.
                if (lumacan == null)
                {

                    lumacan = new LumaCanNetwork(this.components, "LumaCan");
                    ((GenericNetwork)lumacan).Parent = this;

                    LumaCanPacket.isLC3 = true;
                    lumacan.usingnetwork = false;
                    lumacan.usingkvasser = true;
                    lumacan.InitializeNetwork();
                }
                // Runs on every form load while an adapter is present, not only when the
                // connection is first created.
                ConfigurationMgr.setCurrentPTM();
            }
            // Closing the older form with the same Name fires its Closed handler, which normally
            // removes its entry so the Add below succeeds. During home-key processing the entry
            // stays and this form isn't registered. MainForm is never tracked.
            if (Name != "MainForm" && KeypadMgr.OpenForms.ContainsKey(Name))
            {
                PCconfigToolBaseForm sameForm;

                sameForm = KeypadMgr.OpenForms[Name];
                sameForm.Close();
            }

            if ((KeypadMgr.OpenForms.ContainsKey(Name) == false) && (Name != "MainForm"))
            {
                KeypadMgr.OpenForms.Add(Name, this);
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            ShowButtonTexts(this);
        }

        /// <summary>
        /// Mono draws no text on a button under 22 px high unless its text and image are laid out
        /// side by side.
        /// </summary>
        static void ShowButtonTexts(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                if (c is Button && ((Button)c).Image == null)
                    ((Button)c).TextImageRelation = TextImageRelation.ImageBeforeText;
                ShowButtonTexts(c);
            }
        }

        private void HandheldBaseForm_Closed(object sender, EventArgs e)
        {
            if (KeypadMgr.IsHomeKeyProcessing == false)
            {
                KeypadMgr.OpenForms.Remove(Name);
            }
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PCconfigToolBaseForm));
            this.panelIndeterminateProgress = new System.Windows.Forms.Panel();
            this.lblPleaseWait = new System.Windows.Forms.Label();
            this.panelIndeterminateBorder = new System.Windows.Forms.Panel();
            this.pictureBoxLogo = new System.Windows.Forms.PictureBox();
            this.panelIndeterminateProgress.SuspendLayout();
            this.panelIndeterminateBorder.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // panelIndeterminateProgress
            // 
            this.panelIndeterminateProgress.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.panelIndeterminateProgress.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.panelIndeterminateProgress.Controls.Add(this.lblPleaseWait);
            this.panelIndeterminateProgress.Location = new System.Drawing.Point(1, 1);
            this.panelIndeterminateProgress.Name = "panelIndeterminateProgress";
            this.panelIndeterminateProgress.Size = new System.Drawing.Size(372, 30);
            this.panelIndeterminateProgress.TabIndex = 0;
            this.panelIndeterminateProgress.Visible = false;
            // 
            // lblPleaseWait
            // 
            this.lblPleaseWait.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblPleaseWait.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblPleaseWait.Location = new System.Drawing.Point(16, 10);
            this.lblPleaseWait.Name = "lblPleaseWait";
            this.lblPleaseWait.Size = new System.Drawing.Size(360, 20);
            this.lblPleaseWait.TabIndex = 0;
            this.lblPleaseWait.Text = "Processing, please wait...";
            this.lblPleaseWait.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // panelIndeterminateBorder
            // 
            this.panelIndeterminateBorder.BackColor = System.Drawing.Color.Black;
            this.panelIndeterminateBorder.Controls.Add(this.panelIndeterminateProgress);
            this.panelIndeterminateBorder.Location = new System.Drawing.Point(103, 140);
            this.panelIndeterminateBorder.Name = "panelIndeterminateBorder";
            this.panelIndeterminateBorder.Size = new System.Drawing.Size(373, 32);
            this.panelIndeterminateBorder.TabIndex = 0;
            this.panelIndeterminateBorder.Visible = false;
            // 
            // pictureBoxLogo
            // 
            this.pictureBoxLogo.BackColor = System.Drawing.Color.White;
            this.pictureBoxLogo.Dock = System.Windows.Forms.DockStyle.Top;
            this.pictureBoxLogo.Image = ((System.Drawing.Image)(resources.GetObject("pictureBoxLogo.Image")));
            this.pictureBoxLogo.Location = new System.Drawing.Point(0, 0);
            this.pictureBoxLogo.Name = "pictureBoxLogo";
            this.pictureBoxLogo.Size = new System.Drawing.Size(578, 89);
            this.pictureBoxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pictureBoxLogo.TabIndex = 8;
            this.pictureBoxLogo.TabStop = false;
            // 
            // PCconfigToolBaseForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.pictureBoxLogo);
            this.Controls.Add(this.panelIndeterminateBorder);
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(586, 541);
            this.Name = "PCconfigToolBaseForm";
            this.Text = "HandheldForm";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.HandheldBaseForm_Load);
            this.Closed += new System.EventHandler(this.HandheldBaseForm_Closed);
            this.panelIndeterminateProgress.ResumeLayout(false);
            this.panelIndeterminateBorder.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            this.ResumeLayout(false);
        }
        private System.ComponentModel.IContainer components;

        #region IndeterminateProgress controls

        protected System.Windows.Forms.Panel panelIndeterminateProgress;
        private System.Windows.Forms.Label lblPleaseWait;
        private System.Windows.Forms.Panel panelIndeterminateBorder;

        #endregion IndeterminateProgress controls
        
        protected PictureBox pictureBoxLogo;
    }
}
