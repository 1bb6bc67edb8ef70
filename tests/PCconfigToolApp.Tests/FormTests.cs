using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.Configuring;
using Xunit;

namespace PCconfigToolApp.Tests
{
    /// <summary>
    /// The configuring forms on a new project of their own, with no CAN adapter.
    /// </summary>
    public class FormTests
    {
        public FormTests()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) + "/";
            Directory.CreateDirectory(folder);
            user.Default.ProjectFilePath = folder;
            DBMgr.closeConnection();
            DBMgr.DatabaseConnectionPath = folder;
            DBMgr.CreateSystemDatabase();
            DBMgr.InitializeSystemDB();
            DBMgr.ConnectionString = "Data Source=" + folder;
            PCconfigToolBaseForm.CommChecked = true;
            PCconfigToolBaseForm.CommReady = false;
            Project.LoadProject(Project.Create("Lobby", 3));
        }

        private static T Field<T>(object form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
        }

        // The start channels are emptied and filled again for the new size.
        [Fact]
        public void SteppingAPanelsSizeRefillsItsStartChannels()
        {
            using (RelayPanelAddForm form = new RelayPanelAddForm())
            {
                form.Show();
                DomainUpDown size = Field<DomainUpDown>(form, "domainUpDownSize");
                DomainUpDown start = Field<DomainUpDown>(form, "domainUpDownStartChannel");
                start.SelectedIndex = start.Items.Count - 1;

                size.SelectedIndex = 1;

                Assert.Equal("16", size.Text);
                Assert.Equal(0, start.SelectedIndex);
                Assert.Equal(start.Items[0].ToString(), start.Text);
            }
        }
    }
}
