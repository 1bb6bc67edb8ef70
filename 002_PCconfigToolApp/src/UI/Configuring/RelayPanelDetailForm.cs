/*
 * Loads the caller-set RelayPanel into the Details tab labels and the NetworkSettingsUC on Load,
 * and fills the relay grid on every Activated. Double-clicking a grid row opens RelayDetailForm
 * for that relay. OK validates the network tab, copies every field back onto RelayPanel, then
 * saves the panel and its network settings under a progress indicator. A lost LumaCAN message
 * shows an error and keeps the form open; Cancel only closes.
 */
using System;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.UserControls;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Shows a relay panel: its description and relays on one tab, its IP and BACnet settings
    /// (NetworkSettingsUC) on the other.
    /// </summary>
    public partial class RelayPanelDetailForm : PCconfigToolBaseForm
    {
        public RelayPanelDetailForm()
        {
            InitializeComponent();
            // Caps typed descriptions at 50 characters; BtnOK_Click trims before saving, so the
            // stored text is never longer.
            tbDescription.MaxLength = 50;
        }

        /// <summary>
        /// The panel being edited; set by the caller before the form opens.
        /// </summary>
        public RelayPanel RelayPanel { get; set; }

        /// <summary>
        /// RelayPanel must be set before Show, since every line here dereferences it.
        /// </summary>
        private void RelayPanelDetailForm_Load(object sender, EventArgs e)
        {
            // Load runs once per form, so appending to the designer texts does not repeat; with a
            // Size of 8, lblSize reads "Size: 8".
            lblRelayPanelDetail.Text = RelayPanel.LumaCANAddress + " " + lblRelayPanelDetail.Text;
            lblSize.Text += RelayPanel.Size;
            lblChannels.Text += RelayPanel.ChannelNumberRange;
            tbDescription.Text = RelayPanel.Description;
            PopulateNetworkSettings();
        }

        /// <summary>
        /// Runs on each activation, so the grid is rebound and its style rebuilt every time the
        /// form regains focus.
        /// </summary>
        private void PopulateRelays()
        {
            bindingSourceRelays.DataSource = RelayPanel.Relays;

            DataGridTableStyle tableStyle = new DataGridTableStyle();
            // Must match the bound item type's name, or the grid ignores this style.
            tableStyle.MappingName = "Relay";

            DataGridTextBoxColumn channelStyle = new DataGridTextBoxColumn();
            channelStyle.MappingName = "Channel";
            channelStyle.HeaderText = "Channel";
            channelStyle.Width = 55;
            tableStyle.GridColumnStyles.Add(channelStyle);

            DataGridTextBoxColumn typeStyle = new DataGridTextBoxColumn();
            typeStyle.MappingName = "TypeDescription";
            typeStyle.HeaderText = "Type";
            // Empty NullText shows a null Type or Description as a blank cell instead of the
            // grid's default null text.
            typeStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(typeStyle);

            DataGridTextBoxColumn descStyle = new DataGridTextBoxColumn();
            descStyle.MappingName = "Description";
            descStyle.HeaderText = "Description";
            descStyle.NullText = string.Empty;
            tableStyle.GridColumnStyles.Add(descStyle);

            // Without the Clear, each activation would add another style with the same "Relay"
            // mapping name.
            dgRelays.TableStyles.Clear();
            dgRelays.TableStyles.Add(tableStyle);
            // The same three flags are passed in dgRelays_Resize, so both calls size the columns
            // alike.
            ConfigurationMgrLocal.resizeDataGridCols(dgRelays, new bool[] { true, false, false });
        }

        private void PopulateNetworkSettings()
        {
            NetworkSettingsUC ns = networkSettingsUC1;
            // Both radio buttons are set explicitly, so the pair always reflects IsDHCPEnabled.
            ns.rbAutomatic.Checked = RelayPanel.IsDHCPEnabled;
            ns.rbUseIp.Checked = !RelayPanel.IsDHCPEnabled;
            ns.tbIPAddress.Text = IPText(RelayPanel.StaticIP);
            ns.tbSubnet.Text = IPText(RelayPanel.SubnetMask);
            ns.tbGateway.Text = IPText(RelayPanel.Gateway);
            ns.tbPreferredDNS.Text = IPText(RelayPanel.PreferredDNS);
            ns.tbAlternateDNS.Text = IPText(RelayPanel.AlternateDNS);

            // Each stored BACnet number must lie within its NumericUpDown's Minimum and Maximum;
            // setting Value outside that range throws ArgumentOutOfRangeException.
            ns.numericUpDownBMSPort.Value = RelayPanel.BACnetBMSPort;
            ns.numericUpDownPrivateTransferPort.Value = RelayPanel.BACnetPrivateTransferPort;
            ns.numericUpDownDeviceId.Value = RelayPanel.BACnetDeviceId;
            ns.tbDeviceName.Text = RelayPanel.BACnetDeviceName;
            ns.tbDeviceDescription.Text = RelayPanel.BACnetDeviceDescription;
            ns.tbDeviceLocation.Text = RelayPanel.BACnetDeviceLocation;

            // Mono's DomainUpDown keeps its old index through Clear, moves it on each Add and reads the item at it.
            ns.domainUpDownBMSMode.SelectedIndex = -1;
            ns.domainUpDownBMSMode.Items.Clear();
            // Selects the item whose key equals BACnetMode; if none matches, nothing is selected,
            // and BtnOK_Click then leaves BACnetMode unchanged.
            foreach (HandheldUpDownItem item in ConfigurationMgrLocal.GetEthernetModes())
            {
                ns.domainUpDownBMSMode.Items.Add(item);
                if (item.ShortKey == RelayPanel.BACnetMode)
                {
                    ns.domainUpDownBMSMode.SelectedItem = item;
                }
            }
        }

        private static string IPText(int? address)
        {
            // A null address gives an empty text box, so an unset field shows blank rather than a
            // converted zero.
            return address.HasValue ? NetworkSettingsUC.IPAddressIntToString(address.Value) : string.Empty;
        }

        /// <summary>
        /// Wired to DoubleClick. The Count check keeps Current from being read on an empty list;
        /// the chosen Relay object itself goes to RelayDetailForm.
        /// </summary>
        private void DgRelays_Click(object sender, EventArgs e)
        {
            if (bindingSourceRelays.Count > 0)
            {
                RelayDetailForm form = new RelayDetailForm();
                form.Relay = (Relay)bindingSourceRelays.Current;
                openNewForm(this, form);
            }
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            NetworkSettingsUC ns = networkSettingsUC1;
            // On failure, switches to the Network tab so the user sees the problem; nothing is
            // written to RelayPanel.
            if (!ns.Validate())
            {
                tabControl.SelectedTab = tabNetwork;
                return;
            }

            RelayPanel.Description = tbDescription.Text.Trim();
            RelayPanel.IsDHCPEnabled = ns.rbAutomatic.Checked;
            // Static addresses are kept only when they are in use; Validate has parsed them.
            if (!RelayPanel.IsDHCPEnabled)
            {
                RelayPanel.StaticIP = NetworkSettingsUC.IPAddressStringToInt(ns.tbIPAddress.Text.Trim());
                RelayPanel.SubnetMask = NetworkSettingsUC.IPAddressStringToInt(ns.tbSubnet.Text.Trim());
                RelayPanel.Gateway = NetworkSettingsUC.IPAddressStringToInt(ns.tbGateway.Text.Trim());
                RelayPanel.PreferredDNS = NetworkSettingsUC.IPAddressStringToInt(ns.tbPreferredDNS.Text.Trim());
                RelayPanel.AlternateDNS = NetworkSettingsUC.IPAddressStringToInt(ns.tbAlternateDNS.Text.Trim());
            }
            // BACnet values are copied whatever the DHCP choice.
            RelayPanel.BACnetBMSPort = (int)ns.numericUpDownBMSPort.Value;
            RelayPanel.BACnetPrivateTransferPort = (int)ns.numericUpDownPrivateTransferPort.Value;
            RelayPanel.BACnetDeviceId = (int)ns.numericUpDownDeviceId.Value;
            RelayPanel.BACnetDeviceName = ns.tbDeviceName.Text.Trim();
            RelayPanel.BACnetDeviceDescription = ns.tbDeviceDescription.Text.Trim();
            RelayPanel.BACnetDeviceLocation = ns.tbDeviceLocation.Text.Trim();
            // With no mode selected, the panel keeps its previous BACnetMode.
            if (ns.domainUpDownBMSMode.SelectedItem != null)
            {
                RelayPanel.BACnetMode = ((HandheldUpDownItem)ns.domainUpDownBMSMode.SelectedItem).ShortKey;
            }

            try
            {
                // Both saves run inside one progress call. If either throws
                // LumaCANMessageLostException, the error shows and the form stays open for a
                // retry, while the values copied above remain on RelayPanel.
                ProcessWithIndeterminateProgress(delegate
                {
                    RelayPanel.Save();
                    RelayPanel.SaveNetworkSettings();
                });
            }
            catch (LumaCANMessageLostException)
            {
                MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
                MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK,
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return;
            }
            Close();
        }

        private void BtnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void dgRelays_Resize(object sender, EventArgs e)
        {
            // Recomputes the column widths whenever the grid changes size.
            ConfigurationMgrLocal.resizeDataGridCols(dgRelays, new bool[] { true, false, false });
        }

        private void RelayPanelDetailForm_Activated(object sender, EventArgs e)
        {
            // Reloads after RelayDetailForm closes, so relay edits show.
            PopulateRelays();
        }
    }
}
