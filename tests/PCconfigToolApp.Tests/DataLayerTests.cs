/*
 * xUnit builds a new instance for each test, so the constructor gives every test a fresh system
 * database in a new temporary folder and a loaded project "Lobby" of version 3. The tests create
 * entities through their static Create methods and read them back. They check a reload after the
 * connection is closed, the error for an unknown project, the clock order of agenda transitions,
 * that a deleted item leaves nothing to the next one made, and a time-zone lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using Xunit;

namespace PCconfigToolApp.Tests
{
    /// <summary>
    /// Each test works in a new project in a folder of its own; nothing is sent to devices (no network).
    /// </summary>
    public class DataLayerTests
    {
        /// <summary>
        /// This id is kept so a test can load the same project again after it has dropped the
        /// connection.
        /// </summary>
        private readonly Guid projectId;

        public DataLayerTests()
        {
            DeviceJobsTests.NewSystemDatabase();
            projectId = Project.Create("Lobby", 3);
            Project.LoadProject(projectId);
        }

        [Fact]
        public void CreatedProjectOpensAgainWithItsVersionAndRelayPanel()
        {
            RelayPanel.Create(0, 10, 8, 2, 1, 0, null);
            // Closing the connection and clearing Project.Current forces LoadProject to open the
            // project again, so the checks below see what was stored.
            DBMgr.closeConnection();
            Project.Current = null;

            Project.LoadProject(projectId);

            Assert.Equal("Lobby", Project.Current.Name);
            Assert.Equal((short)3, Project.LumicanVersion);
            // The query has no parameters, so it gets empty name and value lists. The stored
            // revision must match that of the assembly holding Project.
            int revision = (int)DBMgr.ExecScalar("SELECT RevisionVersionNumber FROM DatabaseVersion", new List<string>(), new List<object>());
            Assert.Equal(typeof(Project).Assembly.GetName().Version.Revision, revision);
            RelayPanel panel = RelayPanel.GetAllRelayPanels().Single();
            Assert.Equal(10, panel.NodeId);
            Assert.Equal(8, panel.Size);
        }

        [Fact]
        public void LoadingAnUnknownProjectThrows()
        {
            Assert.Throws<Exceptions.ProjectNotFoundException>(() => Project.LoadProject(Guid.NewGuid()));
        }

        // CAST(CONVERT(NCHAR(2), hour) + ':' + CONVERT(NCHAR(2), minute) AS DATETIME) orders the transitions.
        [Fact]
        public void AgendaTransitionsComeInClockOrder()
        {
            Agenda agenda = Agenda.Create((byte)Schedule.Create().Id);
            // The transitions are made 17:30 first and 07:05 second, so only ordering by time
            // gives the expected list.
            AgendaTransition.Create(agenda.Id.Value, 17, 30, 1, AgendaTransition.TransitionType.Absolute, new int[6]);
            AgendaTransition.Create(agenda.Id.Value, 7, 5, 2, AgendaTransition.TransitionType.Absolute, new int[6]);

            var times = Agenda.GetAgenda(agenda.Id.Value).Transitions.Values.Select(t => t.TransitionTime.Value).ToList();

            Assert.Equal(new[] { new DateTime(1900, 1, 1, 7, 5, 0), new DateTime(1900, 1, 1, 17, 30, 0) }, times);
        }

        // DELETE without FROM.
        [Fact]
        public void DeletedChannelEntryIsNoLongerAssigned()
        {
            // The entry is checked before it is deleted, so the False below shows that the row
            // went away rather than never existed.
            new ChannelInfo().SaveChannelNumber(5, 1, 8);
            Assert.True(ChannelInfo.IsChannelNumberAssigned(5));

            ChannelInfo.DeleteEntry(5);

            Assert.False(ChannelInfo.IsChannelNumberAssigned(5));
        }

        // A calendar, area or group made after one was deleted takes its freed id, and nothing of the old one.
        [Fact]
        public void DeletedCalendarAreaAndGroupLeaveNothingToTheNextOneMade()
        {
            Calendar holidays = Calendar.Create("Holidays");
            holidays.ToggleCalendarDate(new DateTime(2026, 12, 10));
            holidays.Delete();
            Calendar closures = Calendar.Create("Closures");
            // The new calendar must reuse the freed id and have no dates, so the date toggled on
            // the old calendar must have been removed with it.
            Assert.Equal(holidays.Id, closures.Id);
            Assert.Empty(closures.CalendarDates);

            Area storage = Area.Create("Storage", false);
            storage.AssignSchedule(Schedule.Create());
            // A schedule and a load-shed trigger on a new AI board give the area something in both
            // lists that are checked on the next area.
            LoadShedTrigger.Create(AIBoard.Create(0, 20, 8, 1, 0, 0), 1, "Shed", 1, null).AssignToArea(storage);
            storage.Delete();
            Area kitchen = Area.Create("Kitchen", false);
            Assert.Equal(storage.Id, kitchen.Id);
            Assert.Empty(kitchen.Schedules);
            Assert.Empty(kitchen.LoadShedTriggers);

            Group stairs = Group.Create();
            GroupChannelRange.Create(stairs.Id, 1, 4, 0);
            stairs.Delete();
            Group hall = Group.Create();
            Assert.Equal(stairs.Id, hall.Id);
            Assert.Empty(hall.Ranges);
        }

        // A parameter written without @, against the time zones of the system database.
        [Fact]
        public void TimeZoneIsFoundByItsStandardName()
        {
            Assert.Equal(480, Entities.TimeZone.GetTimeZone("Pacific Standard Time").Bias);
        }
    }
}
