using System;
using PCconfigToolApp.UI.Base;
using PrinoNo;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Shows the LumaCAN address of the device to locate and turns its locate mode on until OK; the
    /// caller sets the address before the form opens.
    /// </summary>
    public partial class LocateDeviceForm : PCconfigToolBaseForm
    {
        public LocateDeviceForm()
        {
            InitializeComponent();
        }

        public byte DeviceSubnet { get; set; }

        public byte DeviceNodeId { get; set; }

        public int DevicePortNumber { get; set; }

        private void LocateDeviceForm_Load(object sender, EventArgs e)
        {
            lblDevice.Text += DeviceSubnet + ":" + DeviceNodeId + " Port " + DevicePortNumber;
            CommunicationMgr.NodeLocate(new LumaCanAddress() { Subnet = DeviceSubnet, NodeId = DeviceNodeId }, DevicePortNumber, true, lumacan);
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            CommunicationMgr.NodeLocate(new LumaCanAddress() { Subnet = DeviceSubnet, NodeId = DeviceNodeId }, DevicePortNumber, false, lumacan);
            Close();
        }
    }
}
