/*
 * Provides a three-tab WinForms control for editing IP, DNS and BACnet settings, with public
 * controls that outside code reads and fills. The radio-button handlers all route through one
 * method that keeps the IP and DNS tabs on the same choice, static or automatic, and enables the
 * address boxes only for static. Each address box is normalised by formatIPadress when focus
 * leaves it. Validate parses all five address boxes, but only when static entry is chosen. Two
 * static helpers convert between dotted addresses and Int32 values using BitConverter's byte
 * order.
 */
using System;
using System.Drawing;
using System.Net;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.StringResources;

namespace PCconfigToolApp.UI.UserControls
{
    public class NetworkSettingsUC : UserControl
    {
        /// <summary>
        /// Disposed in Dispose only when it is non-null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Label lblIPAddress;
        private Label lblSubnetMask;
        private Label lblDefaultGateway;
        private TabPage tabPageDNS;
        private Label lblPreferred;
        private Label lblAlternateDNS;
        private Label lblDeviceDescription;
        private Label lblDeviceName;
        private Label lblDeviceId;
        private Label lblPrivateTransferPort;
        private Label lblBMSPort;
        /// <summary>
        /// The two radio pairs are public, and EnableDisableStaticAddresses forces each pair to
        /// mirror the other.
        /// </summary>
        public RadioButton rbAutomatic;
        public RadioButton rbUseIp;
        public RadioButton rbUseDNS;
        public RadioButton rbObtainDNS;
        /// <summary>
        /// The address boxes start disabled in InitializeComponent, matching the default automatic
        /// choice.
        /// </summary>
        public PCconfigToolBaseTextBox tbIPAddress;
        public PCconfigToolBaseTextBox tbSubnet;
        public PCconfigToolBaseTextBox tbGateway;
        public PCconfigToolBaseTextBox tbPreferredDNS;
        public PCconfigToolBaseTextBox tbAlternateDNS;
        public NumericUpDown numericUpDownDeviceId;
        public NumericUpDown numericUpDownPrivateTransferPort;
        public NumericUpDown numericUpDownBMSPort;
        public PCconfigToolBaseTextBox tbDeviceName;
        public PCconfigToolBaseTextBox tbDeviceDescription;
        public TabControl tabControlNetworking;
        public TabPage tabPageBACnet;
        public TabPage tabPageIP;
        private Label lblDeviceLocation;
        public PCconfigToolBaseTextBox tbDeviceLocation;

        /// <summary>
        /// ReadOnly, so the user can only step through its items and cannot type free text.
        /// </summary>
        public DomainUpDown domainUpDownBMSMode;
        private Label lblBMSMode;

        public NetworkSettingsUC()
        {
            // InitializeComponent must run first because it creates every control and sets
            // NumericEntryOnly to false; the assignments below then override those designer
            // values.
            InitializeComponent();

            tbIPAddress.NumericEntryOnly = true;
            tbSubnet.NumericEntryOnly = true;
            tbGateway.NumericEntryOnly = true;
            tbPreferredDNS.NumericEntryOnly = true;
            tbAlternateDNS.NumericEntryOnly = true;
            tbDeviceName.MaxLength = 50;
            tbDeviceDescription.MaxLength = 50;
            tbDeviceLocation.MaxLength = 50;

            // Resource strings replace the English literals set in InitializeComponent, so these
            // captions are what the user sees.
            this.tabPageIP.Text = ConfigResources.IPSettings;
            this.tabPageDNS.Text = ConfigResources.DNSSettings;
            this.tabPageBACnet.Text = ConfigResources.BACnetSettings;
            this.rbAutomatic.Text = ConfigResources.ObtainIPAutomatically;
            this.rbUseIp.Text = ConfigResources.UseIP;
            this.lblIPAddress.Text = ConfigResources.IPAddress;
            this.lblSubnetMask.Text = ConfigResources.SubnetMask;
            this.lblDefaultGateway.Text = ConfigResources.DefaultGateway;
            this.rbObtainDNS.Text = ConfigResources.ObtainDNSAutomatically;
            this.rbUseDNS.Text = ConfigResources.UseDNS;
            this.lblPreferred.Text = ConfigResources.PreferredDNSServer;
            this.lblAlternateDNS.Text = ConfigResources.AlternateDNSServer;
            this.lblBMSPort.Text = ConfigResources.BMSPort;
            this.lblPrivateTransferPort.Text = ConfigResources.PrivateTransferPort;
            this.lblDeviceId.Text = ConfigResources.DeviceID;
            this.lblDeviceName.Text = CommonResources.Name;
            this.lblDeviceDescription.Text = CommonResources.Description;
            this.lblDeviceLocation.Text = CommonResources.Location;
        }

        /// <summary>
        /// Returns true when automatic addressing is chosen, without checking any box.
        /// </summary>
        public bool Validate()
        {
            bool result = true;

            // The two static radios are kept in step, so either being checked means all five boxes
            // are in use.
            if (rbUseIp.Checked || rbUseDNS.Checked)
            {
                try
                {
                    // Parsing stops at the first bad box. An empty or blank box also throws
                    // FormatException, so all five boxes must hold an address.
                    IPAddress.Parse(tbIPAddress.Text.Trim());
                    IPAddress.Parse(tbSubnet.Text.Trim());
                    IPAddress.Parse(tbGateway.Text.Trim());
                    IPAddress.Parse(tbPreferredDNS.Text.Trim());
                    IPAddress.Parse(tbAlternateDNS.Text.Trim());
                }
                catch (FormatException)
                {
                    // Only one message appears, however many boxes are invalid.
                    MessageBoxHelper.PrepToCenterMessageBoxOnForm(KeypadMgr.mainForm);
                    MessageBox.Show(ConfigResources.InvalidIPAddress, "",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    result = false;
                }
            }

            return result;
        }

        /// <summary>
        /// Only the button that became checked acts; the CheckedChanged raised on the button being
        /// unchecked does nothing.
        /// </summary>
        private void RbObtainIP_CheckedChanged(object sender, EventArgs e)
        {
            if (rbAutomatic.Checked)
            {
                EnableDisableStaticAddresses(false);
            }
        }

        private void RbUseIp_CheckedChanged(object sender, EventArgs e)
        {
            if (rbUseIp.Checked)
            {
                EnableDisableStaticAddresses(true);
            }
        }

        private void RbObtainDNS_CheckedChanged(object sender, EventArgs e)
        {
            if (rbObtainDNS.Checked)
            {
                EnableDisableStaticAddresses(false);
            }
        }

        private void RbUseDNS_CheckedChanged(object sender, EventArgs e)
        {
            if (rbUseDNS.Checked)
            {
                EnableDisableStaticAddresses(true);
            }
        }

        /// <summary>
        /// Applies one choice to both tabs: true selects static entry and enables the five boxes,
        /// false selects automatic and disables them.
        /// </summary>
        private void EnableDisableStaticAddresses(bool isEnabled)
        {
            // Setting Checked raises the other handlers, which call back with the same value. By
            // then nothing changes, so no further events fire.
            rbAutomatic.Checked = !isEnabled;
            rbAutomatic.TabStop = !isEnabled;
            rbUseIp.Checked = isEnabled;
            rbUseIp.TabStop = isEnabled;
            tbIPAddress.Enabled = isEnabled;
            tbSubnet.Enabled = isEnabled;
            tbGateway.Enabled = isEnabled;

            rbObtainDNS.Checked = !isEnabled;
            rbObtainDNS.TabStop = !isEnabled;
            rbUseDNS.Checked = isEnabled;
            rbUseDNS.TabStop = isEnabled;
            tbPreferredDNS.Enabled = isEnabled;
            tbAlternateDNS.Enabled = isEnabled;
        }

        public static int IPAddressStringToInt(string addressString)
        {
            IPAddress addr = IPAddress.Parse(addressString);
            byte[] bytes = addr.GetAddressBytes();

            return BitConverter.ToInt32(bytes, 0);
        }

        public static string IPAddressIntToString(int address)
        {
            byte[] bytes = BitConverter.GetBytes(address);
            IPAddress addr = new IPAddress(bytes);

            return addr.ToString();
        }

        /// <summary>
        /// Tidy up a typed IP address: insert missing '.' separators and drop leading zeros
        /// </summary>
        private string formatIPadress(string in_ip)
        {
            // Builds the result one typed character at a time. sectionCount counts the digits read
            // in the current section, dropped zeros included, and seenNonZero marks that leading
            // zeros are over.
            string formatted_ip = string.Empty; 
            int sectionCount = 0;
            bool seenNonZero = false;

            for (int ii = 0; ii < in_ip.Length; ii++)
            {
                if (in_ip.Substring(ii, 1) == ".")
                {
                    sectionCount = 0;
                    formatted_ip += in_ip.Substring(ii, 1);
                    seenNonZero = false;

                    // Handle the case that the first char entered is a "."
                    if (formatted_ip.Length == 1)
                    {
                        formatted_ip = "0.";
                    }
                    // Handle an empty section, ie two "." in a row
                    else if (formatted_ip.Substring(formatted_ip.Length - 2, 1) == ".")
                    {
                        formatted_ip = formatted_ip.Substring(0, formatted_ip.Length - 1) + "0.";
                    }
                }
                else
                {
                    // Force in the '.' seperator if needed
                    if (sectionCount == 3)
                    {
                        // After three digits a '.' is forced, so "1921" becomes "192.1".
                        formatted_ip += ".";
                        sectionCount = 0;
                        seenNonZero = false;

                        // Handle an empty section, ie two "." in a row
                        if (formatted_ip.Length == 1 || formatted_ip.Substring(formatted_ip.Length - 2, 1) == ".")
                        {
                            // Covers a forced '.' that lands on an empty result. For "0001", three
                            // dropped zeros are counted, the '.' becomes "0.", and the text before
                            // parsing is "0.1".
                            formatted_ip = formatted_ip.Substring(0, formatted_ip.Length - 1) + "0.";
                        }
                    }

                    if (in_ip.Substring(ii, 1) != "0")
                    {
                        seenNonZero = true;
                    }

                    // Do we have a character to add
                    if (((seenNonZero || (in_ip.Length == ii + 1)) || (in_ip.Substring(ii + 1, 1) == ".")))
                    {
                        formatted_ip += in_ip.Substring(ii, 1);
                        sectionCount++;
                    }
                    else
                    {
                        // Stop adding this character to the formatted address, ie so 000.0.0.0 becomes 0.0.0.0
                        sectionCount++;
                    }
                }
            }

            try
            {
                // When the text parses, IPAddress's canonical form replaces it. Otherwise the
                // partly tidied string is returned as built, and Validate rejects it if static
                // entry is in use.
                formatted_ip = IPAddress.Parse(formatted_ip.Trim()).ToString();
            }
            catch (FormatException)
            {
            }

            return formatted_ip;
        }

        private void tbPreferredDNS_Leave(object sender, EventArgs e)
        {
            // Each Leave handler rewrites only its own box, so typed text is normalised as soon as
            // focus moves away.
            tbPreferredDNS.Text = formatIPadress(tbPreferredDNS.Text);
        }

        private void tbAlternateDNS_Leave(object sender, EventArgs e)
        {
            tbAlternateDNS.Text = formatIPadress(tbAlternateDNS.Text);
        }

        private void tbIPAddress_Leave(object sender, EventArgs e)
        {
            tbIPAddress.Text = formatIPadress(tbIPAddress.Text);
        }

        private void tbSubnet_Leave(object sender, EventArgs e)
        {
            tbSubnet.Text = formatIPadress(tbSubnet.Text);
        }

        private void tbGateway_Leave(object sender, EventArgs e)
        {
            tbGateway.Text = formatIPadress(tbGateway.Text);
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Component resources are released only on an explicit Dispose, not during
            // finalisation.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the three tabs with automatic addressing checked and the address boxes disabled.
        /// It wires the CheckedChanged and Leave handlers. Device ID gets a maximum of 2097152 with
        /// the NumericUpDown default minimum of 0, and both ports are limited to 47808 through
        /// 47816, starting at 47808.
        /// </summary>
        private void InitializeComponent()
        {
            tabControlNetworking = new System.Windows.Forms.TabControl();
            tabPageIP = new System.Windows.Forms.TabPage();
            rbAutomatic = new System.Windows.Forms.RadioButton();
            rbUseIp = new System.Windows.Forms.RadioButton();
            lblIPAddress = new System.Windows.Forms.Label();
            tbIPAddress = new PCconfigToolBaseTextBox();
            lblSubnetMask = new System.Windows.Forms.Label();
            tbSubnet = new PCconfigToolBaseTextBox();
            tbGateway = new PCconfigToolBaseTextBox();
            lblDefaultGateway = new System.Windows.Forms.Label();
            tabPageDNS = new System.Windows.Forms.TabPage();
            domainUpDownBMSMode = new System.Windows.Forms.DomainUpDown();
            lblBMSMode = new System.Windows.Forms.Label();
            rbUseDNS = new System.Windows.Forms.RadioButton();
            rbObtainDNS = new System.Windows.Forms.RadioButton();
            lblPreferred = new System.Windows.Forms.Label();
            lblAlternateDNS = new System.Windows.Forms.Label();
            tbPreferredDNS = new PCconfigToolBaseTextBox();
            tbAlternateDNS = new PCconfigToolBaseTextBox();
            tabPageBACnet = new System.Windows.Forms.TabPage();
            tbDeviceLocation = new PCconfigToolBaseTextBox();
            lblDeviceLocation = new System.Windows.Forms.Label();
            lblDeviceDescription = new System.Windows.Forms.Label();
            lblDeviceName = new System.Windows.Forms.Label();
            numericUpDownDeviceId = new System.Windows.Forms.NumericUpDown();
            lblDeviceId = new System.Windows.Forms.Label();
            numericUpDownPrivateTransferPort = new System.Windows.Forms.NumericUpDown();
            lblPrivateTransferPort = new System.Windows.Forms.Label();
            numericUpDownBMSPort = new System.Windows.Forms.NumericUpDown();
            lblBMSPort = new System.Windows.Forms.Label();
            tbDeviceDescription = new PCconfigToolBaseTextBox();
            tbDeviceName = new PCconfigToolBaseTextBox();
            tabControlNetworking.SuspendLayout();
            tabPageIP.SuspendLayout();
            tabPageDNS.SuspendLayout();
            tabPageBACnet.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownDeviceId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownPrivateTransferPort)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownBMSPort)).BeginInit();
            SuspendLayout();
            // 
            // tabControlNetworking
            // 
            tabControlNetworking.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            tabControlNetworking.Controls.Add(tabPageIP);
            tabControlNetworking.Controls.Add(tabPageDNS);
            tabControlNetworking.Controls.Add(tabPageBACnet);
            tabControlNetworking.Location = new System.Drawing.Point(0, 0);
            tabControlNetworking.Name = "tabControlNetworking";
            tabControlNetworking.SelectedIndex = 0;
            tabControlNetworking.Size = new System.Drawing.Size(548, 350);
            tabControlNetworking.TabIndex = 2;
            // 
            // tabPageIP
            // 
            tabPageIP.Controls.Add(rbAutomatic);
            tabPageIP.Controls.Add(rbUseIp);
            tabPageIP.Controls.Add(lblIPAddress);
            tabPageIP.Controls.Add(tbIPAddress);
            tabPageIP.Controls.Add(lblSubnetMask);
            tabPageIP.Controls.Add(tbSubnet);
            tabPageIP.Controls.Add(tbGateway);
            tabPageIP.Controls.Add(lblDefaultGateway);
            tabPageIP.Location = new System.Drawing.Point(4, 22);
            tabPageIP.Name = "tabPageIP";
            tabPageIP.Size = new System.Drawing.Size(540, 324);
            tabPageIP.TabIndex = 0;
            tabPageIP.Text = "IP Settings";





            rbAutomatic.Checked = true;
            rbAutomatic.Location = new System.Drawing.Point(5, 11);
            rbAutomatic.Name = "rbAutomatic";
            rbAutomatic.Size = new System.Drawing.Size(285, 20);
            rbAutomatic.TabIndex = 0;
            rbAutomatic.TabStop = true;
            rbAutomatic.Text = "Obtain an IP address automatically";
            rbAutomatic.CheckedChanged += new System.EventHandler(RbObtainIP_CheckedChanged);

            rbUseIp.Location = new System.Drawing.Point(5, 39);
            rbUseIp.Name = "rbUseIp";
            rbUseIp.Size = new System.Drawing.Size(285, 20);
            rbUseIp.TabIndex = 2;
            rbUseIp.Text = "Use the following IP address:";
            rbUseIp.CheckedChanged += new System.EventHandler(RbUseIp_CheckedChanged);

            lblIPAddress.Location = new System.Drawing.Point(12, 68);
            lblIPAddress.Name = "lblIPAddress";
            lblIPAddress.Size = new System.Drawing.Size(140, 20);
            lblIPAddress.TabIndex = 3;
            lblIPAddress.Text = "IP address:";

            tbIPAddress.Enabled = false;
            tbIPAddress.Location = new System.Drawing.Point(153, 65);
            tbIPAddress.Name = "tbIPAddress";
            tbIPAddress.NumericEntryOnly = false;
            tbIPAddress.Size = new System.Drawing.Size(125, 20);
            tbIPAddress.TabIndex = 3;
            tbIPAddress.Leave += new System.EventHandler(tbIPAddress_Leave);

            lblSubnetMask.Location = new System.Drawing.Point(12, 97);
            lblSubnetMask.Name = "lblSubnetMask";
            lblSubnetMask.Size = new System.Drawing.Size(140, 20);
            lblSubnetMask.TabIndex = 4;
            lblSubnetMask.Text = "Subnet mask:";

            tbSubnet.Enabled = false;
            tbSubnet.Location = new System.Drawing.Point(153, 94);
            tbSubnet.Name = "tbSubnet";
            tbSubnet.NumericEntryOnly = false;
            tbSubnet.Size = new System.Drawing.Size(125, 20);
            tbSubnet.TabIndex = 4;
            tbSubnet.Leave += new System.EventHandler(tbSubnet_Leave);

            tbGateway.Enabled = false;
            tbGateway.Location = new System.Drawing.Point(153, 124);
            tbGateway.Name = "tbGateway";
            tbGateway.NumericEntryOnly = false;
            tbGateway.Size = new System.Drawing.Size(125, 20);
            tbGateway.TabIndex = 5;
            tbGateway.Leave += new System.EventHandler(tbGateway_Leave);

            lblDefaultGateway.Location = new System.Drawing.Point(12, 127);
            lblDefaultGateway.Name = "lblDefaultGateway";
            lblDefaultGateway.Size = new System.Drawing.Size(140, 20);
            lblDefaultGateway.TabIndex = 6;
            lblDefaultGateway.Text = "Default gateway:";
            // 
            // tabPageDNS
            // 
            tabPageDNS.Controls.Add(domainUpDownBMSMode);
            tabPageDNS.Controls.Add(lblBMSMode);
            tabPageDNS.Controls.Add(rbUseDNS);
            tabPageDNS.Controls.Add(rbObtainDNS);
            tabPageDNS.Controls.Add(lblPreferred);
            tabPageDNS.Controls.Add(lblAlternateDNS);
            tabPageDNS.Controls.Add(tbPreferredDNS);
            tabPageDNS.Controls.Add(tbAlternateDNS);
            tabPageDNS.Location = new System.Drawing.Point(4, 22);
            tabPageDNS.Name = "tabPageDNS";
            tabPageDNS.Size = new System.Drawing.Size(540, 324);
            tabPageDNS.TabIndex = 1;
            tabPageDNS.Text = "DNS Settings";

            domainUpDownBMSMode.Location = new System.Drawing.Point(160, 106);
            domainUpDownBMSMode.Name = "domainUpDownBMSMode";
            domainUpDownBMSMode.ReadOnly = true;
            domainUpDownBMSMode.Size = new System.Drawing.Size(125, 20);
            domainUpDownBMSMode.TabIndex = 4;

            lblBMSMode.Location = new System.Drawing.Point(5, 109);
            lblBMSMode.Name = "lblBMSMode";
            lblBMSMode.Size = new System.Drawing.Size(149, 20);
            lblBMSMode.TabIndex = 5;
            lblBMSMode.Text = "BMS Mode:";

            rbUseDNS.Location = new System.Drawing.Point(5, 30);
            rbUseDNS.Name = "rbUseDNS";
            rbUseDNS.Size = new System.Drawing.Size(280, 20);
            rbUseDNS.TabIndex = 1;
            rbUseDNS.Text = "Use the following DNS server addresses:";
            rbUseDNS.CheckedChanged += new System.EventHandler(RbUseDNS_CheckedChanged);

            rbObtainDNS.Checked = true;
            rbObtainDNS.Location = new System.Drawing.Point(5, 7);
            rbObtainDNS.Name = "rbObtainDNS";
            rbObtainDNS.Size = new System.Drawing.Size(280, 20);
            rbObtainDNS.TabIndex = 0;
            rbObtainDNS.TabStop = true;
            rbObtainDNS.Text = "Obtain DNS server address automaticaly";
            rbObtainDNS.CheckedChanged += new System.EventHandler(RbObtainDNS_CheckedChanged);

            lblPreferred.Location = new System.Drawing.Point(5, 56);
            lblPreferred.Name = "lblPreferred";
            lblPreferred.Size = new System.Drawing.Size(155, 20);
            lblPreferred.TabIndex = 6;
            lblPreferred.Text = "Preferred DNS server:";

            lblAlternateDNS.Location = new System.Drawing.Point(5, 82);
            lblAlternateDNS.Name = "lblAlternateDNS";
            lblAlternateDNS.Size = new System.Drawing.Size(155, 20);
            lblAlternateDNS.TabIndex = 7;
            lblAlternateDNS.Text = "Alternate DNS server:";

            tbPreferredDNS.Enabled = false;
            tbPreferredDNS.Location = new System.Drawing.Point(160, 53);
            tbPreferredDNS.Name = "tbPreferredDNS";
            tbPreferredDNS.NumericEntryOnly = false;
            tbPreferredDNS.Size = new System.Drawing.Size(125, 20);
            tbPreferredDNS.TabIndex = 2;
            tbPreferredDNS.Leave += new System.EventHandler(tbPreferredDNS_Leave);

            tbAlternateDNS.Enabled = false;
            tbAlternateDNS.Location = new System.Drawing.Point(160, 79);
            tbAlternateDNS.Name = "tbAlternateDNS";
            tbAlternateDNS.NumericEntryOnly = false;
            tbAlternateDNS.Size = new System.Drawing.Size(125, 20);
            tbAlternateDNS.TabIndex = 3;
            tbAlternateDNS.Leave += new System.EventHandler(tbAlternateDNS_Leave);
            // 
            // tabPageBACnet
            // 
            tabPageBACnet.Controls.Add(this.tbDeviceLocation);
            tabPageBACnet.Controls.Add(this.lblDeviceLocation);
            tabPageBACnet.Controls.Add(lblDeviceDescription);
            tabPageBACnet.Controls.Add(lblDeviceName);
            tabPageBACnet.Controls.Add(numericUpDownDeviceId);
            tabPageBACnet.Controls.Add(lblDeviceId);
            tabPageBACnet.Controls.Add(numericUpDownPrivateTransferPort);
            tabPageBACnet.Controls.Add(lblPrivateTransferPort);
            tabPageBACnet.Controls.Add(numericUpDownBMSPort);
            tabPageBACnet.Controls.Add(lblBMSPort);
            tabPageBACnet.Controls.Add(tbDeviceDescription);
            tabPageBACnet.Controls.Add(tbDeviceName);
            tabPageBACnet.Location = new System.Drawing.Point(4, 22);
            tabPageBACnet.Name = "tabPageBACnet";
            tabPageBACnet.Size = new System.Drawing.Size(540, 324);
            tabPageBACnet.TabIndex = 2;
            tabPageBACnet.Text = "BACnet Settings";

            //
            // tbDeviceLocation
            //
            this.tbDeviceLocation.Location = new System.Drawing.Point(91, 133);
            this.tbDeviceLocation.Name = "tbDeviceLocation";
            this.tbDeviceLocation.NumericEntryOnly = false;
            this.tbDeviceLocation.Size = new System.Drawing.Size(187, 20);
            this.tbDeviceLocation.TabIndex = 5;

            //
            // lblDeviceLocation
            //
            this.lblDeviceLocation.Location = new System.Drawing.Point(13, 133);
            this.lblDeviceLocation.Name = "lblDeviceLocation";
            this.lblDeviceLocation.Size = new System.Drawing.Size(72, 20);
            this.lblDeviceLocation.TabIndex = 6;
            this.lblDeviceLocation.Text = "Location";

            lblDeviceDescription.Location = new System.Drawing.Point(13, 110);
            lblDeviceDescription.Name = "lblDeviceDescription";
            lblDeviceDescription.Size = new System.Drawing.Size(72, 20);
            lblDeviceDescription.TabIndex = 7;
            lblDeviceDescription.Text = "Description";

            lblDeviceName.Location = new System.Drawing.Point(13, 87);
            lblDeviceName.Name = "lblDeviceName";
            lblDeviceName.Size = new System.Drawing.Size(72, 20);
            lblDeviceName.TabIndex = 8;
            lblDeviceName.Text = "Name";

            numericUpDownDeviceId.Location = new System.Drawing.Point(216, 60);
            numericUpDownDeviceId.Maximum = new decimal(new int[] { 2097152, 0, 0, 0 });
            numericUpDownDeviceId.Name = "numericUpDownDeviceId";
            numericUpDownDeviceId.Size = new System.Drawing.Size(62, 20);
            numericUpDownDeviceId.TabIndex = 2;
            numericUpDownDeviceId.Value = new decimal(new int[] { 1, 0, 0, 0 });

            lblDeviceId.Location = new System.Drawing.Point(13, 64);
            lblDeviceId.Name = "lblDeviceId";
            lblDeviceId.Size = new System.Drawing.Size(197, 20);
            lblDeviceId.TabIndex = 9;
            lblDeviceId.Text = "Device ID";

            numericUpDownPrivateTransferPort.Location = new System.Drawing.Point(216, 33);
            numericUpDownPrivateTransferPort.Maximum = new decimal(new int[] { 47816, 0, 0, 0 });
            numericUpDownPrivateTransferPort.Minimum = new decimal(new int[] { 47808, 0, 0, 0 });
            numericUpDownPrivateTransferPort.Name = "numericUpDownPrivateTransferPort";
            numericUpDownPrivateTransferPort.Size = new System.Drawing.Size(62, 20);
            numericUpDownPrivateTransferPort.TabIndex = 1;
            numericUpDownPrivateTransferPort.Value = new decimal(new int[] { 47808, 0, 0, 0 });

            lblPrivateTransferPort.Location = new System.Drawing.Point(13, 37);
            lblPrivateTransferPort.Name = "lblPrivateTransferPort";
            lblPrivateTransferPort.Size = new System.Drawing.Size(197, 20);
            lblPrivateTransferPort.TabIndex = 10;
            lblPrivateTransferPort.Text = "Private Transfer Port";

            numericUpDownBMSPort.Location = new System.Drawing.Point(216, 6);
            numericUpDownBMSPort.Maximum = new decimal(new int[] { 47816, 0, 0, 0 });
            numericUpDownBMSPort.Minimum = new decimal(new int[] { 47808, 0, 0, 0 });
            numericUpDownBMSPort.Name = "numericUpDownBMSPort";
            numericUpDownBMSPort.Size = new System.Drawing.Size(62, 20);
            numericUpDownBMSPort.TabIndex = 0;
            numericUpDownBMSPort.Value = new decimal(new int[] { 47808, 0, 0, 0 });

            lblBMSPort.Location = new System.Drawing.Point(13, 10);
            lblBMSPort.Name = "lblBMSPort";
            lblBMSPort.Size = new System.Drawing.Size(197, 20);
            lblBMSPort.TabIndex = 11;
            lblBMSPort.Text = "BMS Port";

            tbDeviceDescription.Location = new System.Drawing.Point(91, 110);
            tbDeviceDescription.Name = "tbDeviceDescription";
            tbDeviceDescription.NumericEntryOnly = false;
            tbDeviceDescription.Size = new System.Drawing.Size(187, 20);
            tbDeviceDescription.TabIndex = 4;

            tbDeviceName.Location = new System.Drawing.Point(91, 87);
            tbDeviceName.Name = "tbDeviceName";
            tbDeviceName.NumericEntryOnly = false;
            tbDeviceName.Size = new System.Drawing.Size(187, 20);
            tbDeviceName.TabIndex = 3;
            // 
            // NetworkSettingsUC
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            Controls.Add(tabControlNetworking);
            Name = "NetworkSettingsUC";
            Size = new System.Drawing.Size(548, 350);
            tabControlNetworking.ResumeLayout(false);
            tabPageIP.ResumeLayout(false);
            tabPageIP.PerformLayout();
            tabPageDNS.ResumeLayout(false);
            tabPageDNS.PerformLayout();
            tabPageBACnet.ResumeLayout(false);
            tabPageBACnet.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownDeviceId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownPrivateTransferPort)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(numericUpDownBMSPort)).EndInit();
            ResumeLayout(false);

        }
    }
}
