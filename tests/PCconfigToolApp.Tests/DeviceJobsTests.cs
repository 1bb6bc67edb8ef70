using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PacketSniffer;
using PCconfigToolApp.DataAccess;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;
using PCconfigToolApp.UI.Configuring;
using Xunit;

// The tests share the program's statics (database, network, project), so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PCconfigToolApp.Tests
{
    /// <summary>
    /// The device stand-in playing stubs/LumaCANDevice/devices.txt (relay panel 0:10, AI board 0:20,
    /// digital switch 0:30) on a bus of its own, and the program's network on it.
    /// </summary>
    public class DeviceBus : IDisposable
    {
        public readonly List<string> Frames = new List<string>();
        private readonly Process device;

        public DeviceBus()
        {
            Environment.SetEnvironmentVariable("CANLIB_PORT", "47871");
            device = Play(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "devices.txt"));

            PCconfigToolBaseForm.CommChecked = true;
            PCconfigToolBaseForm.CommReady = true;
            PCconfigToolBaseForm.lumacan = new LumaCanNetwork(new Container(), "LumaCan");
            LumaCanPacket.isLC3 = true;
            PCconfigToolBaseForm.lumacan.usingnetwork = false;
            PCconfigToolBaseForm.lumacan.usingkvasser = true;
            PCconfigToolBaseForm.lumacan.InitializeNetwork();
        }

        /// <summary>
        /// A device stand-in playing the devices of the file on this bus; what it prints goes to Frames.
        /// </summary>
        public Process Play(string devices)
        {
            Func<int> started = () => { lock (Frames) return Frames.Count(frame => frame == "on the bus"); };
            int before = started();
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LumaCANDevice.exe") + "\" \"" + devices + "\"");
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            info.EnvironmentVariables["CANLIB_PORT"] = "47871";
            Process process = Process.Start(info);
            process.OutputDataReceived += (sender, e) => { lock (Frames) Frames.Add(e.Data); };
            process.BeginOutputReadLine();
            Stopwatch watch = Stopwatch.StartNew();
            while (started() == before && watch.Elapsed.TotalSeconds < 20)
                Thread.Sleep(20);
            return process;
        }

        /// <summary>
        /// Runs the action, then the form loop until done, closing every message box on the way;
        /// fails the given seconds after the action.
        /// </summary>
        public static void Run(Action action, Func<bool> done, int seconds)
        {
            Messages(delegate
            {
                // The form loads first: a load asks the bus for the PTM, which can take seconds.
                action();
                Stopwatch watch = Stopwatch.StartNew();
                while (!done() && watch.Elapsed.TotalSeconds < seconds)
                {
                    Application.DoEvents();
                    Thread.Sleep(20);
                }
            });
            Assert.True(done(), "not done in " + seconds + " s");
        }

        /// <summary>
        /// Runs the action, closing each message box it shows; returns their texts.
        /// </summary>
        public static List<string> Messages(Action action)
        {
            List<string> texts = new List<string>();
            System.Windows.Forms.Timer close = new System.Windows.Forms.Timer() { Interval = 100 };
            close.Tick += delegate
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MessageBoxForm").ToList())
                {
                    texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
                    box.Close();
                }
            };
            close.Start();
            action();
            close.Stop();
            return texts;
        }

        // The other tests work without a network.
        public void Dispose()
        {
            device.Kill();
            PCconfigToolBaseForm.lumacan = null;
            PCconfigToolBaseForm.CommReady = false;
        }
    }

    public class DeviceJobsTests : IClassFixture<DeviceBus>
    {
        private readonly DeviceBus bus;
        private readonly string folder;

        public DeviceJobsTests(DeviceBus bus)
        {
            this.bus = bus;
            folder = NewSystemDatabase();
            Project.LoadProject(Project.Create("Lobby", 3));
            CommunicationMgr.DetectedGuid = Project.Current.Id;
            ConfigurationMgr.currentPTM = null;
            ConfigurationMgr.setActiveMpuList(null);
        }

        private static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()) + "/";
            Directory.CreateDirectory(folder);
            user.Default.ProjectFilePath = folder;
            return folder;
        }

        /// <summary>
        /// A new project folder holding the system database, the program's database from now on.
        /// </summary>
        internal static string NewSystemDatabase()
        {
            string folder = NewFolder();
            DBMgr.closeConnection();
            DBMgr.DatabaseConnectionPath = folder;
            DBMgr.CreateSystemDatabase();
            DBMgr.InitializeSystemDB();
            DBMgr.ConnectionString = "Data Source=" + folder;
            return folder;
        }

        internal static Action Click(Form form, string handler)
        {
            return () => form.GetType().GetMethod(handler, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });
        }

        private static void NetworkInventory()
        {
            using (NetworkInventoryForm form = new NetworkInventoryForm())
            {
                DeviceBus.Run(form.Show, () => !ConfigurationMgr.isNetworkInventoryProcessing, 60);
            }
        }

        [Fact]
        public void NetworkInventoryStoresTheDevicesOnTheBus()
        {
            NetworkInventory();

            RelayPanel panel = RelayPanel.GetAllRelayPanels().Single();
            Assert.Equal("0:10 8", panel.Subnet + ":" + panel.NodeId + " " + panel.Size);
            Assert.Equal(8, panel.Relays.Count);
            AIBoard board = AIBoard.GetAllAIBoards().Single();
            Assert.Equal("0:20", board.Subnet + ":" + board.NodeId);
            DigitalSwitch digitalSwitch = DigitalSwitch.GetAllDigitalSwitches().Single();
            Assert.Equal("0:30 4", digitalSwitch.Subnet + ":" + digitalSwitch.NodeId + " " + digitalSwitch.Size);
        }

        [Fact]
        public void ExportThenImportIntoAnotherProjectGivesTheSameAreasGroupsAndSchedules()
        {
            NetworkInventory();
            // System Defaults' demand response, S1 to S3 of each type set apart, and the clock on Central time.
            string[] strategies = new[] { "NonDim", "Dim", "PhotoTarget" }.SelectMany(type => new[] { 1, 2, 3 }.Select(n => "domainUpDown" + type + "S" + n)).ToArray();
            Func<string> shown = () =>
            {
                using (SystemDefaultsForm form = new SystemDefaultsForm())
                {
                    form.Show();
                    return string.Join(",", strategies.Select(name => FormTests.Field<DomainUpDown>(form, name).Text)) + "; " + Project.Current.TimeZoneStdName;
                }
            };
            using (SystemDefaultsForm form = new SystemDefaultsForm())
            {
                form.Show();
                // Non Dimming has Off and On: On, Off, On; the others their 2nd, 3rd and 4th item.
                foreach (DomainUpDown box in strategies.Select(name => FormTests.Field<DomainUpDown>(form, name)))
                    box.SelectedIndex = (box.Name.Last() - '0') % box.Items.Count;
                DeviceBus.Run(Click(form, "BtnSave_Click"), () => true, 20);
            }
            Project.UpdateProject(Project.Current.SelectedCity, Project.Current.Latitude, 6, 30, 18, 45, DateTime.Today,
                Entities.TimeZone.GetTimeZone("Central Standard Time"), false);
            string defaults = shown();
            Area.Create("Hall", false);
            Group group = Group.Create();
            group.Description = "Stairs";
            group.Save();
            Schedule schedule = Schedule.Create();
            schedule.Description = "Weekdays";
            schedule.EffectiveStartMonth = 3;
            schedule.EffectiveStopDay = 31;
            schedule.Save();
            Func<string> contents = () => string.Join("; ",
                Area.GetAllAreas().Select(a => a.Id + " " + a.Description)
                .Concat(Group.GetAllGroups().Select(g => g.Id + " " + g.Description))
                .Concat(Schedule.GetAllSchedules().Select(s => s.Id + " " + s.Description + " " + s.EffectiveStartMonth + "/" + s.EffectiveStopDay)));
            string exported = contents();

            using (ExportProjectForm export = new ExportProjectForm() { projectToExport = Project.Current })
            {
                export.Show();
                DeviceBus.Run(Click(export, "BtnDone_Click"), () => !ConfigurationMgr.isExportProcessing, 120);
            }
            NewFolder();
            using (ImportProjectForm import = new ImportProjectForm())
            {
                import.Show();
                Assert.Equal(Project.Current.Id, import.ProjectId);
                DeviceBus.Run(Click(import, "BtnImport_Click"), () => !ConfigurationMgr.isImportProcessing, 120);
            }

            Assert.EndsWith(Project.Current.Id + "-Lobby.sdf", DBMgr.ConnectionString);
            Assert.Equal("1 Hall; 0 Stairs; 1 Weekdays 3/31", exported);
            Assert.Equal(exported, contents());
            Project.LoadProject(Project.Current.Id);
            Assert.EndsWith("; Central Standard Time", defaults);
            Assert.Equal(defaults, shown());
        }

        // An import whose query goes unanswered ends, and Import is offered again.
        [Fact]
        public void ImportWithALostMessageCanBeTriedAgain()
        {
            using (ImportProjectForm import = new ImportProjectForm())
            {
                import.Show();
                // The time master it asks is not on the bus.
                ConfigurationMgr.currentPTM = new List<PrinoNo.LumaCanAddress>() { new PrinoNo.LumaCanAddress() { Subnet = 0, NodeId = 99 } };
                DeviceBus.Run(Click(import, "BtnImport_Click"), () => !ConfigurationMgr.isImportProcessing, 60);
                Assert.True(FormTests.Field<Button>(import, "btnImport").Visible);
            }
        }

        // Export of a project with no permanent time master is refused, and the export ends.
        [Fact]
        public void ExportWithNoTimeMasterIsRefusedAndEnds()
        {
            using (ExportProjectForm export = new ExportProjectForm() { projectToExport = Project.Current })
            {
                export.Show();
                Assert.Equal(new[] { "Not able to export. This project does not have a Permanent Time Master." },
                    DeviceBus.Messages(Click(export, "BtnDone_Click")));
            }
            Assert.False(ConfigurationMgr.isExportProcessing);
        }

        // A line the stand-in printed.
        private bool Heard(string line)
        {
            lock (bus.Frames)
                return bus.Frames.Any(frame => frame != null && frame.EndsWith(line));
        }

        // Relay 1 of the panel the inventory found ("Channel: 1" on its form) is the stand-in's first channel.
        [Fact]
        public void RelayTestOfRelay1SwitchesTheFirstChannelOnAndOff()
        {
            NetworkInventory();
            Relay relay = RelayPanel.GetAllRelayPanels().Single().Relays.Single(r => r.PortNumber == 1);

            using (RelayTestForm form = new RelayTestForm() { Relay = relay })
            {
                form.Show();
                DeviceBus.Run(Click(form, "BtnTurnOn_Click"), () => Heard("10: channel 0 level 255"), 5);
                DeviceBus.Run(Click(form, "BtnTurnOff_Click"), () => Heard("10: channel 0 level 0"), 5);
            }
        }

        [Fact]
        public void WithCommunicationsDisabledARelayPanelIsCreatedAndNothingIsSent()
        {
            int heard;
            lock (bus.Frames)
                heard = bus.Frames.Count;
            PCconfigToolBaseForm.CommReady = false;
            try
            {
                RelayPanel.Create(0, 12, 8, 2, 1, 0, PCconfigToolBaseForm.lumacan);
            }
            finally
            {
                PCconfigToolBaseForm.CommReady = true;
            }
            Thread.Sleep(500);

            RelayPanel panel = RelayPanel.GetAllRelayPanels().Single();
            Assert.Equal("0:12", panel.Subnet + ":" + panel.NodeId);
            lock (bus.Frames)
                Assert.Equal(heard, bus.Frames.Count);
        }

        // Blink time, emergency action and a demand-response strategy set in System Defaults reach
        // the panel and are shown again when the form is opened again.
        [Fact]
        public void SystemDefaultsAreWrittenToThePanelAndShownAgain()
        {
            NetworkInventory();
            string[] names = { "domainUpDownBlinkTime", "domainUpDownEmergencyAction", "domainUpDownNonDimS1" };
            // The panel's lines for the system-wide blink time, emergency action and non-dimming strategies.
            string[] lines = { "06-FF-FC-00-00-01-02 = ", "05-FF-FC-00-00-02 = ", "06-FF-FC-00-00-05-03 = 03-" };
            string chosen;
            using (SystemDefaultsForm form = new SystemDefaultsForm())
            {
                form.Show();
                DomainUpDown[] boxes = names.Select(name => FormTests.Field<DomainUpDown>(form, name)).ToArray();
                for (int i = 0; i < boxes.Length; i++)
                {
                    boxes[i].SelectedIndex = (boxes[i].SelectedIndex + 1) % boxes[i].Items.Count;
                    lines[i] += ((HandheldUpDownItem)boxes[i].SelectedItem).ShortKey.ToString("X2");
                }
                chosen = string.Join(",", boxes.Select(box => box.Text));
                DeviceBus.Run(Click(form, "BtnSave_Click"), () => lines.All(line => { lock (bus.Frames) return bus.Frames.Any(frame => frame != null && frame.Contains(line)); }), 20);
            }
            using (SystemDefaultsForm form = new SystemDefaultsForm())
            {
                form.Show();
                Assert.Equal(chosen, string.Join(",", names.Select(name => FormTests.Field<DomainUpDown>(form, name).Text)));
            }
        }

        // Save Configuration clears the dirty flag of each database on the panel, which acknowledges each.
        [Fact]
        public void SaveConfigurationIsAcknowledgedByThePanel()
        {
            NetworkInventory();
            using (ProjectToolsForm form = new ProjectToolsForm())
            {
                form.Show();
                // Each write waits for its acknowledgement; the last database's is heard only when all were.
                DeviceBus.Run(Click(form, "BtnSaveConfig_Click"), () => Heard("tx cmd 76 from 10: 03-FF-F8-C9-00"), 20);
            }
        }

        // Temporary PTM: of the panels discovered, the one chosen becomes time master and the other stops being one.
        [Fact]
        public void TemporaryPtmMakesTheChosenPanelTimeMasterAndTheOtherNot()
        {
            File.WriteAllText(folder + "panel.txt", "1 1 0 11 2.1.0 8-15 second panel\n");
            Process second = bus.Play(folder + "panel.txt");
            try
            {
                using (ChangeTimeMasterForm form = new ChangeTimeMasterForm())
                {
                    form.Show();
                    Click(form, "btnDiscover_Click")();
                    FormTests.Field<DomainUpDown>(form, "cbRealyCabinates").Text = "11";
                    // IsTimeMaster of node 11 (0B) set, of node 10 (0A) cleared.
                    DeviceBus.Run(Click(form, "btnSetPTM_Click_1"), () => Heard("FC-00-0B-00-64-93 = 01") && Heard("FC-00-0A-00-64-93 = 00"), 10);
                    // With a panel that is gone among the active ones, setting again fails.
                    ConfigurationMgr.setActiveMpuList(new List<PrinoNo.LumaCanAddress>() { new PrinoNo.LumaCanAddress() { Subnet = 0, NodeId = 12 } });
                    Assert.ThrowsAny<Exception>(Click(form, "btnSetPTM_Click_1"));
                }
                // The dialog loads again, showing no time master.
                using (ChangeTimeMasterForm form = new ChangeTimeMasterForm())
                {
                    Click(form, "ChangeTimeMaster_Load")();
                    Assert.Equal("", FormTests.Field<Label>(form, "lblTempPTMVal").Text);
                }
            }
            finally
            {
                second.Kill();
            }
        }

        [Fact]
        public void LocateDeviceTurnsLocateOnUntilOK()
        {
            using (LocateDeviceForm form = new LocateDeviceForm() { DeviceNodeId = 30 })
            {
                DeviceBus.Run(form.Show, () => Heard("30: locate on"), 5);
                DeviceBus.Run(Click(form, "BtnOK_Click"), () => Heard("30: locate off"), 5);
            }
        }
    }
}
