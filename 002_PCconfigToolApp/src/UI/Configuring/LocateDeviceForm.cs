using System;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.Configuring
{
    /// <summary>
    /// Shows the LumaCAN address of the device to locate; the caller sets the address before the
    /// form opens.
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
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            Close();
        }
    }
}
