/*
 * Tests project files in a folder made fresh for each test, and the main window that shows them.
 * The constructor creates a new system database and keeps its folder, which GetProjects lists. One
 * test creates, copies and deletes a project; the other opens MainForm and a project window while
 * recording any exception raised on the UI thread.
 */
using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.Configuring;
using Xunit;

namespace PCconfigToolApp.Tests
{
    /// <summary>
    /// Projects in a folder of their own, and the main windows on them with no CAN adapter.
    /// </summary>
    public class ProjectTests
    {
        /// <summary>
        /// Folder returned by NewSystemDatabase; projects are listed from here.
        /// </summary>
        private readonly string folder;

        public ProjectTests()
        {
            folder = DeviceJobsTests.NewSystemDatabase();
        }

        [Fact]
        public void ProjectIsListedCopiedAndDeleted()
        {
            Guid id = Project.Create("Lobby", 2);
            Project lobby = Project.GetProjects(folder).Single();
            Assert.Equal(id, lobby.Id);
            Assert.Equal("Lobby", lobby.Name);

            // The copy gets a new id and the new name, and the LumicanVersion of 2 given at
            // creation is expected to carry over.
            lobby.CopyOrRename("Annex", "copy", folder);
            Project annex = Project.GetProjects(folder).Single(p => p.Name == "Annex");
            Assert.NotEqual(id, annex.Id);
            Project.LoadProject(annex.Id);
            Assert.Equal("Annex", Project.Current.Name);
            Assert.Equal((short)2, Project.LumicanVersion);

            // The connection opened by loading the copy is closed before the original is deleted.
            DBMgr.closeConnection();
            lobby.Delete();
            // Only the copy remains after the delete.
            Assert.Equal(new[] { annex.Id }, Project.GetProjects(folder).Select(p => p.Id));
        }

        // The project list is filled while its grid has no rows laid out yet.
        [Fact]
        public void MainWindowShowsTheProjectListAndAProject()
        {
            Guid id = Project.Create("Lobby", 3);
            PCconfigToolBaseForm.CommChecked = true;
            PCconfigToolBaseForm.CommReady = false;
            Exception error = null;
            // Keeps only the first exception; exceptions thrown in event handlers during DoEvents
            // reach this event rather than the test.
            ThreadExceptionEventHandler record = (sender, e) => error = error ?? e.Exception;
            Application.ThreadException += record;
            try
            {
                using (MainForm main = new MainForm())
                {
                    main.Show();
                    Application.DoEvents();
                    // The project list is the first MDI child shown.
                    Assert.IsType<ProjectListForm>(main.ActiveMdiChild);

                    Project.LoadProject(id);
                    ProjectMainForm project = new ProjectMainForm() { MdiParent = main };
                    project.Show();
                    Application.DoEvents();
                    Assert.Same(project, main.ActiveMdiChild);
                    main.Close();
                }
            }
            finally
            {
                // Removed in finally, so later tests do not report into this handler.
                Application.ThreadException -= record;
            }
            Assert.Null(error);
        }
    }
}
