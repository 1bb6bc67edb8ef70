/*
 * A Windows Forms dialog for testing one relay. On load it fills label and button text from string
 * resources and creates a LumaCan network only if none exists yet. Each button sends a channel
 * message with the Relay's node and channel through CommunicationMgr. Relay must be set before any
 * click, or the handlers throw.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
	public class RelayTestForm : PCconfigToolBaseForm
	{
        private System.ComponentModel.IContainer components;

		private Button btnTurnOn;
		private Button btnTurnOff;
		private Button btnDone;
		private Label lblTestInstructions;
		private Label lblRelayTest;
		
		protected override void Dispose(bool disposing)
		{
			// components stays null until Load runs, so disposing earlier skips it.
			if (disposing && components != null)
				components.Dispose();
			
			base.Dispose(disposing);
		}
		
		private void InitializeComponent()
		{
			this.btnTurnOn = new System.Windows.Forms.Button();
			this.btnTurnOff = new System.Windows.Forms.Button();
			this.btnDone = new System.Windows.Forms.Button();
			this.lblTestInstructions = new System.Windows.Forms.Label();
			this.lblRelayTest = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// pictureBoxLogo
			// 
			this.pictureBoxLogo.Size = new System.Drawing.Size(603, 89);
			// 
			// btnTurnOn
			// 
			this.btnTurnOn.Location = new System.Drawing.Point(191, 397);
			this.btnTurnOn.Name = "btnTurnOn";
			this.btnTurnOn.Size = new System.Drawing.Size(60, 20);
			this.btnTurnOn.TabIndex = 0;
			this.btnTurnOn.Text = "Turn On";
			this.btnTurnOn.Click += new System.EventHandler(this.BtnTurnOn_Click);
			// 
			// btnTurnOff
			// 
			this.btnTurnOff.Location = new System.Drawing.Point(251, 397);
			this.btnTurnOff.Name = "btnTurnOff";
			this.btnTurnOff.Size = new System.Drawing.Size(60, 20);
			this.btnTurnOff.TabIndex = 1;
			this.btnTurnOff.Text = "Turn Off";
			this.btnTurnOff.Click += new System.EventHandler(this.BtnTurnOff_Click);
			// 
			// btnDone
			// 
			this.btnDone.Location = new System.Drawing.Point(311, 397);
			this.btnDone.Name = "btnDone";
			this.btnDone.Size = new System.Drawing.Size(60, 20);
			this.btnDone.TabIndex = 2;
			this.btnDone.Text = "Done";
			this.btnDone.Click += new System.EventHandler(this.BtnDone_Click);
			// 
			// lblTestInstructions
			// 
			this.lblTestInstructions.Location = new System.Drawing.Point(133, 230);
			this.lblTestInstructions.Name = "lblTestInstructions";
			this.lblTestInstructions.Size = new System.Drawing.Size(290, 140);
			this.lblTestInstructions.TabIndex = 10;
			this.lblTestInstructions.Text = "label1";
			// 
			// lblRelayTest
			// 
			this.lblRelayTest.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
			this.lblRelayTest.Location = new System.Drawing.Point(219, 190);
			this.lblRelayTest.Name = "lblRelayTest";
			this.lblRelayTest.Size = new System.Drawing.Size(119, 20);
			this.lblRelayTest.TabIndex = 9;
			this.lblRelayTest.Text = "lblRelayTest";
			this.lblRelayTest.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			
			// 
			// RelayTestForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(603, 558);
			this.ControlBox = false;
			this.Controls.Add(this.lblTestInstructions);
			this.Controls.Add(this.lblRelayTest);
			this.Controls.Add(this.btnDone);
			this.Controls.Add(this.btnTurnOff);
			this.Controls.Add(this.btnTurnOn);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RelayTestForm";
			this.Text = "";
			this.Load += new System.EventHandler(this.RelayTestForm_Load);
			this.Controls.SetChildIndex(this.btnTurnOn, 0);
			this.Controls.SetChildIndex(this.btnTurnOff, 0);
			this.Controls.SetChildIndex(this.btnDone, 0);
			this.Controls.SetChildIndex(this.lblRelayTest, 0);
			this.Controls.SetChildIndex(this.lblTestInstructions, 0);
			this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
			((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
			this.ResumeLayout(false);
		}

        public Entities.Relay Relay { get; set; }

		public RelayTestForm ()
		{
			InitializeComponent();
		}
		
		private void RelayTestForm_Load(object sender, EventArgs e)
		{
			lblRelayTest.Text = StringResources.ConfigResources.RelayTest;
			lblTestInstructions.Text = StringResources.ConfigResources.RelayTestInstructions;
			btnTurnOn.Text = StringResources.ConfigResources.TurnOn;
			btnTurnOff.Text = StringResources.ConfigResources.TurnOff;

			// The network below is added to this container, so the form's Dispose releases it.
			components = new System.ComponentModel.Container();
			if (lumacan == null)
			{
				lumacan = new PacketSniffer.LumaCanNetwork(components, "LumaCan");
				lumacan.Parent = this;
				// Static flag, so it affects every LumaCanPacket in the process.
				PacketSniffer.LumaCanPacket.isLC3 = true;
				lumacan.usingnetwork = false;
				lumacan.usingkvasser = true;
				lumacan.InitializeNetwork();
			}
		}
		
		private void BtnDone_Click(object sender, EventArgs e)
		{
            // Sends 0 with the power-write command before closing.
            CommunicationMgr.ChannelMsg(Relay.NodeId, Relay.Channel, 0, PacketSniffer.LumaCanPacket.t_cmd.ECAN_CMD_POWER_WRITE, lumacan);
			Close();
		}
		
		private void BtnTurnOn_Click(object sender, EventArgs e)
		{
            // On sends 255 and Off sends 0, both with the same command.
            CommunicationMgr.ChannelMsg(Relay.NodeId, Relay.Channel, 255, PacketSniffer.LumaCanPacket.t_cmd.ECAN_CMD_SOUND_IO, lumacan);
		}
		
		private void BtnTurnOff_Click(object sender, EventArgs e)
		{
            CommunicationMgr.ChannelMsg(Relay.NodeId, Relay.Channel, 0, PacketSniffer.LumaCanPacket.t_cmd.ECAN_CMD_SOUND_IO, lumacan);
		}
	}
}
