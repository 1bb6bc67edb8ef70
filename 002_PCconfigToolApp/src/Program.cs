using System;
using System.Windows.Forms;
using PCconfigToolApp.UI;

namespace PCconfigToolApp
{
    static class Program
    {
        /// <summary>
        /// The message id that MainForm answers by restoring and raising itself (WM_APP + 1).
        /// </summary>
        public const int WM_SHOWME = 0x8000 + 1;

        /// <summary>
        /// Set while NetworkInventoryForm queries the relays of a panel.
        /// </summary>
        public static bool IsRelayQueryGoing;

        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
