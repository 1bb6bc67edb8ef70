/*
 * Drives the app's configuring forms in xUnit tests. Each test runs on a fresh database and on a
 * new project that the constructor creates and loads. Each test shows a form, reaches its controls
 * by field name through Field, and fires its event handlers through DeviceJobsTests.Click. It then
 * checks either the controls or the entities read back from the project. Dialogs that a handler
 * opens are found in Application.OpenForms and disposed by using blocks, so the next lookup finds
 * one form only. Message boxes are answered by a timer that AnswerYes starts before the click that
 * raises them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.Configuring;
using PCconfigToolApp.UI.Configuring.Areas;
using PCconfigToolApp.UI.Controlling;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.UI.UserControls;
using Xunit;

namespace PCconfigToolApp.Tests
{
    /// <summary>
    /// The configuring forms on a new project of their own, with no CAN adapter.
    /// </summary>
    public class FormTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so this runs before every test. It makes a
        /// new system database, sets the static communication flags, and creates and loads a
        /// project, so Project.Current is set before any form opens.
        /// </summary>
        public FormTests()
        {
            DeviceJobsTests.NewSystemDatabase();
            // These flags are static on the base form, so they are set again here rather than left
            // as an earlier test or window set them.
            PCconfigToolBaseForm.CommChecked = true;
            PCconfigToolBaseForm.CommReady = false;
            // Forms open on their own, not in the main window that an earlier test closed.
            typeof(PCconfigToolBaseForm).Assembly.GetType("PCconfigToolApp.KeypadMgr").GetField("mainForm", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, null);
            // Project.Create returns the new project's Guid, which LoadProject takes to make it
            // the current project.
            Project.LoadProject(Project.Create("Lobby", 3));
        }

        /// <summary>
        /// Reads an instance field, public or not, by name from the object's runtime type and casts
        /// it to T. A name that matches no field makes GetField return null, and GetValue then
        /// throws NullReferenceException. A private field declared only on a base class is not
        /// found this way, and a wrong T throws InvalidCastException.
        /// </summary>
        internal static T Field<T>(object form, string name)
        {
            return (T)form.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(form);
        }

        // The start channels are emptied and filled again for the new size.
        [Fact]
        public void SteppingAPanelsSizeRefillsItsStartChannels()
        {
            using (RelayPanelAddForm form = new RelayPanelAddForm())
            {
                // Show creates the form and raises Load, so the form is set up as a user would see
                // it before its controls are touched.
                form.Show();
                DomainUpDown size = Field<DomainUpDown>(form, "domainUpDownSize");
                DomainUpDown start = Field<DomainUpDown>(form, "domainUpDownStartChannel");
                // Starting on the last entry lets a reset to the first be told apart from a list
                // left as it was.
                start.SelectedIndex = start.Items.Count - 1;

                // Index 1 of the size list is expected to read 16; this change is what must refill
                // the start list.
                size.SelectedIndex = 1;

                Assert.Equal("16", size.Text);
                // Had the start list not been refilled, its index would still be the last one set
                // above, not 0.
                Assert.Equal(0, start.SelectedIndex);
                Assert.Equal(start.Items[0].ToString(), start.Text);
            }
        }
    
        // A node id in use on any subnet is not offered for a new panel.
        [Fact]
        public void NodeIdsInUseAreNotOfferedForANewPanel()
        {
            // Node ids 10 and 5 are taken here, 10 by two panels with different first arguments;
            // these are the ids the asserts expect to be left out.
            RelayPanel.Create(0, 10, 8, 2, 1, 0, null);
            RelayPanel.Create(1, 10, 8, 2, 1, 0, null);
            AIBoard.Create(0, 5, 8, 1, 0, 0);
            // relayPanelCount is set in the initializer, so it holds before Show runs the form's
            // setup.
            using (RelayPanelAddForm form = new RelayPanelAddForm() { relayPanelCount = 2 })
            {
                form.Show();
                var offered = Field<DomainUpDown>(form, "domainUpDownNodeId").Items.Cast<object>().Select(item => item.ToString()).ToList();
                Assert.DoesNotContain("5", offered);
                Assert.DoesNotContain("10", offered);
                // 4 belongs to no device here, so this shows that free ids are still offered and
                // the list is not simply empty.
                Assert.Contains("4", offered);
            }
        }

        // The range form of a group, opened by Add, given channels and OK'd; returns what it said.
        private static List<string> AddRange(GroupDetailForm form, int start, int stop)
        {
            // Click returns a delegate for the named handler; calling it at once opens the range
            // form.
            DeviceJobsTests.Click(form, "BtnAdd_Click")();
            // Single throws unless exactly one range form is open, so each earlier one must
            // already be gone; the using block disposes this one whatever OK did.
            using (Form range = Application.OpenForms.OfType<GroupChannelRangeForm>().Single())
            {
                Field<NumericUpDown>(range, "numericUpDownRangeStart").Value = start;
                Field<NumericUpDown>(range, "numericUpDownRangeStop").Value = stop;
                // The OK click is handed to DeviceBus.Messages as a delegate, and the message
                // texts it gathers are returned; the group test reads an empty list as the range
                // being taken.
                return DeviceBus.Messages(DeviceJobsTests.Click(range, "BtnOK_Click"));
            }
        }

        // A range over the panel's four relays is kept; one over channels no relay has is refused.
        [Fact]
        public void GroupKeepsARangeOfRelaysThatExistAndRefusesOneOfMissingChannels()
        {
            RelayPanel panel = RelayPanel.Create(0, 10, 8, 2, 1, 0, null);
            // Four relays, one for each port from 1 to 4; the range 1-4 below is accepted and 5-6
            // is refused.
            for (byte port = 1; port <= 4; port++)
            {
                Relay.Create(panel.Id, 0, 10, port, 0, 0, 2, 1);
            }
            using (GroupDetailForm form = new GroupDetailForm() { Group = Group.Create() })
            {
                form.Show();
                Field<TextBox>(form, "tbDescription").Text = "Stairs";
                Assert.Empty(AddRange(form, 1, 4));
                // The refused range gives exactly one message, and the check after OK shows it was
                // not kept.
                Assert.Equal(new[] { ConfigResources.ChannelRangeChannelsNotAssigned }, AddRange(form, 5, 6));
                // OK saves the group; the asserts below read it back from the project, not from
                // the form.
                DeviceJobsTests.Click(form, "BtnOK_Click")();
            }
            Group stairs = Group.GetAllGroups().Single();
            Assert.Equal("Stairs", stairs.Description);
            // Ranges is a keyed collection, so its Values are joined; a lone 1-4 entry proves 5-6
            // was dropped.
            Assert.Equal("1-4", string.Join(",", stairs.Ranges.Values.Select(range => range.RangeStartDisplay + "-" + range.RangeStopDisplay)));
        }

        // A day clicked and two quick-filled are bold again when the calendar is opened again.
        [Fact]
        public void CalendarShowsItsClickedAndQuickFilledDaysWhenOpenedAgain()
        {
            // The first of the current month, so every day used exists: AddDays(9) is the 10th,
            // and the quick fill covers the 20th and 21st.
            DateTime month = new DateTime(DateTime.Today.Year, DateTime.Today.Month, 1);
            using (CalendarDetailForm form = new CalendarDetailForm())
            {
                form.Show();
                Field<MindFusion.Scheduling.Compact.Calendar>(form, "calendarMindFusion").Selection.Set(month.AddDays(9));
                // The form's click handler is run to take in the selected day, as a user's click
                // would.
                DeviceJobsTests.Click(form, "calendarMindFusion_Click")();
                DeviceJobsTests.Click(form, "BtnAddQuickFill_Click")();
                using (Form fill = Application.OpenForms.OfType<CalendarQuickFillForm>().Single())
                {
                    DateRangeUC range = Field<DateRangeUC>(fill, "dateRangeUCRange");
                    range.StartDate = new HDUDateStruct() { Month = (byte)month.Month, Day = 20, Year = (short)month.Year };
                    range.EndDate = new HDUDateStruct() { Month = (byte)month.Month, Day = 21, Year = (short)month.Year };
                    // Update passes the range to the calendar form; the using block then disposes
                    // the fill form.
                    DeviceJobsTests.Click(fill, "BtnUpdate_Click")();
                }
                Field<TextBox>(form, "tbName").Text = "Holidays";
                // Save stores the calendar under the name typed, and GetAllCalendars reads it back
                // below.
                DeviceJobsTests.Click(form, "BtnSave_Click")();
            }
            using (CalendarDetailForm form = new CalendarDetailForm() { Calendar = Calendar.GetAllCalendars().Single() })
            {
                form.Show();
                // Each bold DateStyle is written as from-day and to-day, so a single day reads
                // 10-10 and the two filled days read 20-21.
                var days = Field<MindFusion.Scheduling.Compact.Calendar>(form, "calendarMindFusion").DayStyles.Cast<MindFusion.Scheduling.Compact.DateStyle>()
                    .Where(style => style.Style.HeaderFont.Bold).Select(style => style.From.Day + "-" + style.To.Day);
                // Sorting makes the check independent of the DayStyles order; both strings are
                // five characters long, so the text order puts 10-10 first.
                Assert.Equal(new[] { "10-10", "20-21" }, days.OrderBy(day => day.Length).ThenBy(day => day));
            }
        }

        // A monthly range whose end is day 31 alone is bold up to the 30th of a 30-day month.
        [Fact]
        public void RangeEndingOnThe31stFillsA30DayMonth()
        {
            using (CalendarDetailForm form = new CalendarDetailForm())
            {
                form.Show();
                DeviceJobsTests.Click(form, "BtnAddQuickFill_Click")();
                using (Form fill = Application.OpenForms.OfType<CalendarQuickFillForm>().Single())
                {
                    DateRangeUC range = Field<DateRangeUC>(fill, "dateRangeUCRange");
                    // Only Day is set on each end; Month and Year stay at their default of zero.
                    range.StartDate = new HDUDateStruct() { Day = 1 };
                    range.EndDate = new HDUDateStruct() { Day = 31 };
                    DeviceJobsTests.Click(fill, "BtnUpdate_Click")();
                }
                var calendar = Field<MindFusion.Scheduling.Compact.Calendar>(form, "calendarMindFusion");
                // Styles from the current month are cleared, so only those drawn for the month
                // stepped to are counted.
                calendar.DayStyles.Clear();
                // On to April 2027 by the calendar's month button.
                calendar.Date = new DateTime(2027, 3, 1);
                // MoveMonths is private to the calendar and is called by reflection with 1,
                // stepping from March 2027 to April, which has 30 days; an end on the 31st is
                // expected to stop at the 30th.
                calendar.GetType().GetMethod("MoveMonths", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(calendar, new object[] { 1 });
                // Distinct makes a span that is drawn more than once count once.
                Assert.Equal(new[] { "1-30" }, calendar.DayStyles.Cast<MindFusion.Scheduling.Compact.DateStyle>()
                    .Where(style => style.Style.HeaderFont.Bold).Select(style => style.From.Day + "-" + style.To.Day).Distinct());
            }
        }

        // The language chosen is the one selected when the form is opened again.
        [Fact]
        public void LanguageChosenIsShownAgain()
        {
            // The stored language is emptied and saved, so the first form opens with no earlier
            // choice.
            user.Default.Language = string.Empty;
            user.Default.Save();
            using (LanguageDefaultsForm form = new LanguageDefaultsForm())
            {
                form.Show();
                ComboBox languages = Field<ComboBox>(form, "comboBoxLanguage");
                // The last language in the list is picked; the assert below expects it to be
                // en-US.
                languages.SelectedIndex = languages.Items.Count - 1;
                DeviceJobsTests.Click(form, "BtnOK_Click")();
            }
            // Reload reads the saved settings back, so the second form sees what OK stored rather
            // than values still held in memory.
            user.Default.Reload();
            using (LanguageDefaultsForm form = new LanguageDefaultsForm())
            {
                form.Show();
                // The combo box items are CultureInfo objects, so the check is on the culture
                // name.
                Assert.Equal("en-US", ((System.Globalization.CultureInfo)Field<ComboBox>(form, "comboBoxLanguage").SelectedItem).Name);
            }
        }

        // The relays under a tree's panel nodes.
        private static string Relays(TreeView tree)
        {
            // Only the first root node is walked: its children are panels and theirs are relays,
            // joined by commas in tree order.
            return string.Join(",", tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(panel => panel.Nodes.Cast<TreeNode>()).Select(node => node.Text));
        }

        // The next message box is answered Yes.
        private static void AnswerYes()
        {
            // A Windows Forms timer ticks on the UI thread, so it fires inside the message box's
            // own loop while the click that shows the box is still running. Every 100 ms it looks
            // for a form whose type is named MessageBoxForm. On finding one it stops and clicks
            // the button whose text, with the & mnemonic removed, is Yes. If no box ever opens,
            // the timer keeps ticking.
            Timer yes = new Timer() { Interval = 100 };
            yes.Tick += delegate
            {
                // ToList copies the open forms first, because clicking Yes closes the box and
                // changes Application.OpenForms during the loop.
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    yes.Stop();
                    // First throws if the box has no Yes button.
                    box.Controls.OfType<Button>().First(button => button.Text.Replace("&", "") == "Yes").PerformClick();
                }
            };
            yes.Start();
        }

        // The relay node of a tree with the text given.
        private static TreeNode Node(TreeView tree, string text)
        {
            // Single throws if no relay node has this text, or if more than one does.
            return tree.Nodes[0].Nodes.Cast<TreeNode>().SelectMany(panel => panel.Nodes.Cast<TreeNode>()).Single(node => node.Text == text);
        }

        /// <summary>
        /// Three panel relays and the DRC relay are moved into the area, and then Relay 02 and the
        /// DRC relay, which the sensor uses, are moved back out.
        /// </summary>
        [Fact]
        public void RelaysMovedToAnAreaLeaveAvailableAndOneComesBack()
        {
            RelayPanel panel = RelayPanel.Create(0, 10, 8, 2, 1, 0, null);
            for (byte port = 1; port <= 4; port++)
            {
                Relay.Create(panel.Id, 0, 10, port, 1, 0, 2, 1);
            }
            // A DRC smart pack and its relay on channel 8, as the inventory makes them.
            DRCRelay.CREATE(DRCSmartPack.Create(0, 40, 1, null, 9, 1, 2, 0).Id, 0, 40, 8);
            // Relays go to an area that has a schedule and an occupancy sensor.
            Area hall = Area.Create("Hall", false);
            hall.AssignSchedule(Schedule.Create());
            AIBoard.Create(0, 20, 8, 1, 0, 0);
            // The sensor belongs to the area, so a DRC relay from the area can later be tied to
            // it.
            OccSensor.Create(AIBoard.GetAllAIBoards().Single(), 1, "Hall sensor", 3, 1, DeviceType.OccupancySensor, 50).AssignToArea(hall);
            using (AvailableAssignedForm form = new AvailableAssignedForm() { Area = Area.GetAllAreas().Single() })
            {
                form.Show();
                PCconfigToolBaseTreeView available = Field<PCconfigToolBaseTreeView>(form, "treeViewAvailable");
                PCconfigToolBaseTreeView assigned = Field<PCconfigToolBaseTreeView>(form, "treeViewAssigned");
                // Relays 01 to 03 and the DRC relay, as a click and three Ctrl+clicks select them.
                available.SelectedNode = Node(available, "Relay 01");
                // The form moves SelectedNode together with every node in allNodesSelected.
                available.allNodesSelected.Add(Node(available, "Relay 02"));
                available.allNodesSelected.Add(Node(available, "Relay 03"));
                available.allNodesSelected.Add(Node(available, "DRC Relay 9"));
                DeviceJobsTests.Click(form, "rightArrow_Click")();

                Assert.Equal("Relay 04", Relays(available));
                // The DRC relay sits under its own panel node, which comes first in the tree, so
                // its name leads the joined list.
                Assert.Equal("DRC Relay 9,Relay 01,Relay 02,Relay 03", Relays(assigned));
                Area area = Area.GetAllAreas().Single();
                // The count is 3, not 4, because Relays holds only the panel relays; the DRC relay
                // is kept in DRCRelays.
                Assert.Equal(3, area.Relays.Count);
                // Tying the sensor to the area's only DRC relay means that moving that relay out
                // must also untie it.
                area.OccSensors.Single().AssignDRCRelay(area.DRCRelays.Values.Single());

                assigned.SelectedNode = Node(assigned, "Relay 02");
                assigned.allNodesSelected.Add(Node(assigned, "DRC Relay 9"));
                // The form asks before a relay leaves an area: Yes.
                AnswerYes();
                DeviceJobsTests.Click(form, "leftArrow_Click")();

                Assert.Equal("Relay 01,Relay 03", Relays(assigned));
                // Relays moved back return to the available tree under their panels, beside Relay
                // 04.
                Assert.Equal("DRC Relay 9,Relay 02,Relay 04", Relays(available));
            }
            // Read back after the form is disposed: the area keeps two relays, and the sensor no
            // longer lists the DRC relay.
            Assert.Equal(2, Area.GetAllAreas().Single().Relays.Count);
            Assert.Empty(Area.GetAllAreas().Single().OccSensors.Single().DRCRelays);
        }
    
        // A relay goes to an area that has no schedule yet.
        [Fact]
        public void RelayGoesToAnAreaWithNoSchedule()
        {
            Relay.Create(RelayPanel.Create(0, 10, 8, 2, 1, 0, null).Id, 0, 10, 1, 1, 0, 2, 1);
            // Unlike the test above, AssignSchedule is not called, so the move runs on an area
            // without a schedule.
            Area.Create("Hall", false);
            using (AvailableAssignedForm form = new AvailableAssignedForm() { Area = Area.GetAllAreas().Single() })
            {
                form.Show();
                PCconfigToolBaseTreeView available = Field<PCconfigToolBaseTreeView>(form, "treeViewAvailable");
                available.SelectedNode = Node(available, "Relay 01");
                DeviceJobsTests.Click(form, "rightArrow_Click")();
                Assert.Equal("Relay 01", Relays(Field<PCconfigToolBaseTreeView>(form, "treeViewAssigned")));
            }
        }

        // The group selected is the one deleted.
        [Fact]
        public void DeleteRemovesTheSelectedGroup()
        {
            foreach (string name in new[] { "Stairs", "Hall" })
            {
                Group group = Group.Create();
                group.Description = name;
                // Each group is saved with its description, so the list form loads both.
                group.Save();
            }
            using (GroupListForm form = new GroupListForm())
            {
                form.Show();
                // Position 1 is the second row, Hall here, as the remaining Stairs shows.
                Field<BindingSource>(form, "bindingSourceGroups").Position = 1;
                // Delete asks for confirmation, and the timer answers Yes.
                AnswerYes();
                DeviceJobsTests.Click(form, "BtnDelete_Click")();
            }
            Assert.Equal("Stairs", Group.GetAllGroups().Single().Description);
        }

        // Devices tab: the row clicked (port 3) gets the device that Update opens.
        [Fact]
        public void DeviceSetThroughTheDevicesTabLandsOnThePortChosen()
        {
            AIBoard.Create(0, 20, 8, 1, 0, 0);
            using (InputDetailForm form = new InputDetailForm() { AIBoard = AIBoard.GetAllAIBoards().Single() })
            {
                form.Show();
                // The Activated handler is run directly, so its work is done before the grid is
                // used.
                DeviceJobsTests.Click(form, "InputDetailForm_Activated")();
                TabPage devices = Field<TabPage>(form, "tabPageDevices");
                ((TabControl)devices.Parent).SelectedTab = devices;
                // DoEvents lets the tab switch be processed before the grid rows are used.
                Application.DoEvents();
                DataGrid grid = Field<DataGrid>(form, "dgDevices");
                // Rows are zero based: row 2 is port 3, and row 3 below is port 4.
                grid.CurrentRowIndex = 2;
                DeviceJobsTests.Click(form, "btnUpdate_Click")();

                using (Form device = Application.OpenForms.OfType<InputDeviceForm>().Single())
                {
                    // The device form takes the focus from the grid, as in the main window.
                    typeof(Control).GetMethod("OnLeave", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { EventArgs.Empty });
                    DeviceJobsTests.Click(device, "BtnSave_Click")();
                }
                // The grid is refilled as the device form closes; the next row clicked (port 4)
                // is the one Update opens.
                grid.CurrentRowIndex = 3;
                DeviceJobsTests.Click(form, "btnUpdate_Click")();
                using (Form device = Application.OpenForms.OfType<InputDeviceForm>().Single())
                {
                    Field<NumericUpDown>(device, "numericUpDownId").Value = 2;
                    DeviceJobsTests.Click(device, "BtnSave_Click")();
                }
            }
            // Ports are sorted before comparing, so the order kept in OccSensors does not matter;
            // 3 and 4 show that each Update opened the row clicked.
            Assert.Equal(new[] { 3, 4 }, AIBoard.GetAllAIBoards().Single().OccSensors.Select(sensor => (int)sensor.Port).OrderBy(port => port));
        }

        // A relay saved as pulsed, on for 3 s, shows its pulse settings editable when reopened.
        [Fact]
        public void APulsedRelayShowsItsPulseSettingsEditableWhenReopened()
        {
            RelayPanel panel = RelayPanel.Create(0, 10, 8, 2, 1, 0, null);
            Relay.Create(panel.Id, 0, 10, 1, 1, 0, 2, 1);
            using (RelayDetailForm form = new RelayDetailForm() { Relay = RelayPanel.GetAllRelayPanels().Single().Relays.Single() })
            {
                form.Show();
                // Pulsed, with ON seconds checked and 3 typed, is what the reopened form must
                // show.
                Field<CheckBox>(form, "ckPulsedRelay").Checked = true;
                Field<CheckBox>(form, "ckONSEC").Checked = true;
                Field<TextBox>(form, "txtONSEC").Text = "3";
                DeviceJobsTests.Click(form, "BtnSave_Click")();
            }
            // A new form over the relay read back from its panel, so its values come from what
            // Save stored.
            using (RelayDetailForm form = new RelayDetailForm() { Relay = RelayPanel.GetAllRelayPanels().Single().Relays.Single() })
            {
                form.Show();
                Assert.True(Field<CheckBox>(form, "ckPulsedRelay").Checked);
                Assert.True(Field<CheckBox>(form, "ckONSEC").Checked && Field<CheckBox>(form, "ckONSEC").Enabled);
                // Both the normal-relay box and the seconds text box must be enabled, not only
                // checked or filled.
                Assert.True(Field<CheckBox>(form, "ckNormalRelay").Enabled && Field<TextBox>(form, "txtONSEC").Enabled);
                Assert.Equal("3", Field<TextBox>(form, "txtONSEC").Text);
            }
        }

        // OCC tab: Add lists the sensors in no area, and the one chosen joins the area's list.
        [Fact]
        public void OccupancySensorAddedFromTheOccTabJoinsTheArea()
        {
            AIBoard.Create(0, 20, 8, 1, 0, 0);
            OccSensor.Create(AIBoard.GetAllAIBoards().Single(), 1, "Hall sensor", 3, 1, DeviceType.OccupancySensor, 50);
            // CurrentArea is static and is set before the form opens; the list form and the add
            // form both work on that area.
            ConfigurationMgr.CurrentArea = Area.Create("Kitchen", false);
            using (AreaOccSensorListForm form = new AreaOccSensorListForm())
            {
                form.Show();
                // Add opens the add form, which Single expects to be the only one open.
                DeviceJobsTests.Click(form, "BtnAdd_Click")();
                using (Form add = Application.OpenForms.OfType<AreaOccSensorAddForm>().Single())
                {
                    // The one sensor that is in no area is the only one offered.
                    Assert.Equal("Hall sensor", Field<BindingSource>(add, "bindingSourceOccSensors").OfType<OccSensor>().Single().Description);
                    // Double-clicking the grid takes its current row, here the single sensor, into
                    // the area.
                    DeviceJobsTests.Click(add, "dgOccSensors_DoubleClick")();
                }
                Assert.Equal("Hall sensor", Field<BindingSource>(form, "bindingSourceOccSensors").OfType<OccSensor>().Single().Description);
            }
            // Once the sensor is in the area it is no longer available, and it keeps port 1.
            Assert.Empty(OccSensor.GetAvailableOccSensors());
            Assert.Equal(1, Area.GetAllAreas().Single().OccSensors.Single().Port);
        }

        // A project kept with the 24-hour clock shows its 16:44 sunset so when it is opened again.
        [Fact]
        public void TheTwentyFourHourClockShowsAnAfternoonSunsetAfterReopening()
        {
            // The sunset is passed as 16 and 44, and the project is then loaded again so
            // Project.Current holds the stored values.
            Project.UpdateProject(0, 40, 7, 10, 16, 44, DateTime.Today, false, new byte[2], Project.Current.TimeZone, true, false);
            Project.LoadProject(Project.Current.Id);
            using (SetClockForm form = new SetClockForm())
            {
                form.Show();
                // The clock is read as a plain Control; Field looks up fields on its runtime type,
                // so its tab and picker are still found.
                Control clock = Field<Control>(form, "clockUC1");
                TabPage astronomical = Field<TabPage>(clock, "tabPageAstronomical");
                ((TabControl)astronomical.Parent).SelectedTab = astronomical;
                // 16:44, rather than a 12-hour form, shows that the 24-hour setting came back with
                // the project.
                Assert.Equal("16:44", Field<DateTimePicker>(clock, "dateTimePickerSunset").Text);
            }
        }
    }
}
