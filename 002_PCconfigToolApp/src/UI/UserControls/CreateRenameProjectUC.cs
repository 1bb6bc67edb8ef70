using System;
using System.Windows.Forms;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp.UI.UserControls
{
    /// <summary>
    /// The name entry that ProjectListForm shows to create, copy or rename a project. The host
    /// wires btnCreate and btnCancel and sets the captions for each use.
    /// </summary>
    public partial class CreateRenameProjectUC : PCconfigToolBaseUserControl
    {
        public CreateRenameProjectUC()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The LumaCAN version chosen for a new project: 2 or 3.
        /// </summary>
        public short LumicanVersion
        {
            get
            {
                return rbLumaCAN2.Checked ? (short)2 : (short)3;
            }
        }
    }
}
