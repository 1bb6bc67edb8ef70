/*
 * Hosts the application's main MDI window. On load it puts a disabled "none" placeholder in each
 * list submenu and opens the project list as a docked child; most menu commands then open a child
 * form through openNewForm. Hovering the Areas, Panels, Inputs, Groups, Schedules and Calendars
 * entries rebuilds their submenus from the current entity lists. Each generated item is tagged
 * with its entity, so one shared click handler per submenu can open the matching detail form.
 * MdiChildActivate enables or disables whole menus depending on which child is active, and a
 * custom window message restores the window and brings it forward.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Reflection;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Configuring;
using PCconfigToolApp.UI.Configuring.Areas;
using PCconfigToolApp.UI.Controlling;
using System.Runtime.InteropServices;
using System.Threading;

namespace PCconfigToolApp.UI
    {
public partial class MainForm : Base.PCconfigToolBaseForm
    {
    public static bool IsNoNetworkFormShowing;

    // sub menu always contains menu item "none"
    // it is removed when list is populated
    // and then restored when no items are entered in list
    ToolStripMenuItem noAreas = new ToolStripMenuItem("none");
    /// <summary>
    /// Each placeholder is one field instance reused for its own submenu. MainForm_Load disables it
    /// and adds it, and the MouseEnter builders add the same instance back after Clear when the
    /// fetched list is empty, so a submenu never holds more than one placeholder.
    /// </summary>
    ToolStripMenuItem noPanels = new ToolStripMenuItem("none");
    ToolStripMenuItem noInputs = new ToolStripMenuItem("none");
    ToolStripMenuItem noGroups = new ToolStripMenuItem("none");
    ToolStripMenuItem noSchedules = new ToolStripMenuItem("none");
    ToolStripMenuItem noCalendars = new ToolStripMenuItem("none");


    /// <summary>
    /// Declares the Win32 FindWindow function from user32.dll; SetLastError = true lets
    /// Marshal.GetLastWin32Error report why a lookup returned IntPtr.Zero.
    /// </summary>
    [DllImport("user32.dll", SetLastError = true)]
    static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

    public MainForm()
        {
        InitializeComponent();
        }

    /// <summary>
    /// Intercepts the custom Program.WM_SHOWME message to restore and raise this window; every
    /// message, that one included, still reaches base.WndProc afterwards, so default processing is
    /// kept.
    /// </summary>
    protected override void WndProc(ref Message m)
        {
        if (m.Msg == Program.WM_SHOWME)
            {
            ShowMe();
            }
        base.WndProc(ref m);
        }

    void ShowMe()
        {
        // Restore window state to Normal.  
        if (WindowState == FormWindowState.Minimized)
            {
            WindowState = FormWindowState.Normal;
            }

        // Toggle form topmost property to force the form to become topmost  
        bool temp = TopMost;
        // Setting TopMost to true raises the window above the others, and setting it straight back
        // to the saved value leaves the form's own topmost setting unchanged, so the only lasting
        // effect is the new z-order.
        TopMost = true;
        TopMost = temp;
        }

    private void MainForm_Load(object sender, EventArgs e)
        {
        // KeypadMgr.mainForm is assigned first, before any child form is created in this method.
        KeypadMgr.mainForm = this;
       
        noAreas.Enabled = false;
        // Adding a placeholder gives every list submenu at least one entry before its first hover,
        // which WinForms needs to show a submenu arrow; the MouseEnter handlers later replace it
        // with real items.
        areasToolStripMenuItem1.DropDownItems.Add(noAreas);

        noPanels.Enabled = false;
        PanelsToolStripMenuItem.DropDownItems.Add(noPanels);
        
        noInputs.Enabled = false;
        InputsToolStripMenuItem.DropDownItems.Add(noInputs);

        noGroups.Enabled = false;
        GroupsToolStripMenuItem.DropDownItems.Add(noGroups);
       
        noSchedules.Enabled = false;
        schedulesToolStripMenuItem.DropDownItems.Add(noSchedules);

        noCalendars.Enabled = false;
        calendarsToolStripMenuItem.DropDownItems.Add(noCalendars);

        // The project list opens as a docked MDI child with formActions "loadProject", the same
        // value projectToolStripMenuItem_Click uses when it has to create one.
        ProjectListForm frm = new ProjectListForm();
        frm.formActions = "loadProject";
        frm.MdiParent = this;
        frm.Dock = DockStyle.Fill;
        frm.Show();
        // The UI culture is set only after the project list has been created and shown, so it
        // governs resource lookups made afterwards on this thread, such as the strings read in
        // aboutToolStripMenuItem_Click, rather than whatever the project list read while it was
        // being built.
        Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(user.Default.Language);
        }
    
    /// <summary>
    /// manage menu strip states based on menu item selection
    /// </summary>
    private void MainForm_MdiChildActivate(object sender, EventArgs e)
        {
        // The strip is re-enabled on every activation, which lifts an earlier ImportProjectForm
        // lock. When no child is active the method returns here, and the individual menus keep
        // whatever state they last had.
        MainMenuStrip.Enabled = true;
        if (this.ActiveMdiChild == null)
            {
            return;
            }
        // Children are told apart by their Name string; any child other than the project list
        // turns the Configure, Timing and Maintenance entries back on.
        if (this.ActiveMdiChild.Name != "ProjectListForm")
            {
            configurationToolStripMenuItem.Enabled = true;
            timingToolStripMenuItem.Enabled = true;
            projectToolStripMenuItem.Enabled = true;
            }
        else
            {
            configurationToolStripMenuItem.Enabled = false;
            timingToolStripMenuItem.Enabled = false;
            projectToolStripMenuItem.Enabled = false;
            // The cast requires the active child to derive from PCconfigToolBaseForm; a child
            // named "ProjectListForm" of any other type would make it throw InvalidCastException.
            // The title is then reset to the default text.
            KeypadMgr.CloseAllOpenFormsExceptThis(((Base.PCconfigToolBaseForm)ActiveMdiChild));
            this.Text = "LandeNor Visual Programmer";
            }
        // This check runs after the one above. For ImportProjectForm the menus are first enabled
        // and then the whole strip is disabled, so Configure stays enabled but unreachable until
        // another child activates.
        if(ActiveMdiChild.Name == "ImportProjectForm")
            {
            MainMenuStrip.Enabled = false;
            }
        }

    private void projectToolStripMenuItem_Click(object sender, EventArgs e)
        {
        // An existing project list, found in KeypadMgr.OpenForms under its name, is reused instead
        // of creating a second one; a new form is built only when that key is absent.
        if (KeypadMgr.OpenForms.ContainsKey("ProjectListForm"))
            {
            KeypadMgr.OpenForms["ProjectListForm"].Show();
            KeypadMgr.OpenForms["ProjectListForm"].Focus();
            // Mono's Focus doesn't activate an MDI child as Windows does.
            KeypadMgr.OpenForms["ProjectListForm"].Activate();
            return;
            }
        ProjectListForm frm = new ProjectListForm();
        frm.formActions = "loadProject";
        openNewForm(this, frm);
        }

    private void ToolsStripMenuItem_Click(object sender, EventArgs e)
        {
        // The configuration and timing handlers follow the same order:
        // KeypadMgr.CloseAllFormsExceptMainForms first, then construct the form, then pass it to
        // openNewForm with this window as the first argument.
        KeypadMgr.CloseAllFormsExceptMainForms();
        ProjectToolsForm frm = new ProjectToolsForm();
        openNewForm(this, frm);
        }

    private void PanelsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        // The Areas item's Owner is the Configure drop-down, which also holds Panels, so hiding it
        // closes that open drop-down before the list form opens; areasToolStripMenuItem1_Click
        // does the same.
        areasToolStripMenuItem1.Owner.Hide();
        KeypadMgr.CloseAllFormsExceptMainForms();
        RelayPanelListForm frm = new RelayPanelListForm();
        openNewForm(this, frm);
        }

    private void InputsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        InputListForm frm = new InputListForm();
        openNewForm(this, frm);
        }

    private void GroupsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        GroupListForm frm = new GroupListForm();
        openNewForm(this, frm);
        }

    private void systemDefaultsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        SystemDefaultsForm frm = new SystemDefaultsForm();
        openNewForm(this, frm);
        }

    /// <summary>
    /// The area handlers here open their forms without assigning ConfigurationMgr.CurrentArea,
    /// unlike areaMenuSelection, leaving it at whatever value it already holds.
    /// </summary>
    private void areaDetailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaDetailForm frm = new AreaDetailForm();
        openNewForm(this, frm);
        }

    private void areaRelaysToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaRelayListForm frm = new AreaRelayListForm();
        openNewForm(this, frm);
        }

    private void areaSwitchesToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaSwitchListForm frm = new AreaSwitchListForm();
        openNewForm(this, frm);
        }

    private void areaOCCToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaOccSensorListForm frm = new AreaOccSensorListForm();
        openNewForm(this, frm);
        }

    private void areaPCToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaPhotocellListForm frm = new AreaPhotocellListForm();
        openNewForm(this, frm);
        }

    private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
        Assembly a = Assembly.GetExecutingAssembly();

        // Get the product name from the AssemblyProductAttribute.
        var attr = (AssemblyProductAttribute)
        Attribute.GetCustomAttribute(a, typeof(AssemblyProductAttribute));
        string Product = attr.Product;

        // Get the copyright message from  AssemblyCopyrightAttribute.
        var attrCopyright = (AssemblyCopyrightAttribute)
        Attribute.GetCustomAttribute(a, typeof(AssemblyCopyrightAttribute));
        string copyright = attrCopyright.Copyright;

        var attrDescription = (AssemblyDescriptionAttribute)
        Attribute.GetCustomAttribute(a, typeof(AssemblyDescriptionAttribute));
        string description = attrDescription.Description;

        // Get the version 
        System.Version v = a.GetName().Version;

        // Minor and build are padded to two digits, and the build is left out when it is 0:
        // version 3.7.12 gives "3.07.12", while 3.15.0 gives "3.15".
        string aboutText = UI.StringResources.CommonResources.ApplicationVersion + " " + v.Major + "." +
                    ((v.Minor >= 10) ? v.Minor.ToString() : ("0" + v.Minor));
        if(v.Build > 0)
            {
            aboutText = aboutText + "." + ((v.Build >= 10 )? v.Build.ToString() : ("0" + v.Build));
            }
        // A second line adds a fixed version string after the CanTranslatorVersion resource label;
        // this value is not read from the assembly.
        aboutText = aboutText + Environment.NewLine + UI.StringResources.CommonResources.CanTranslatorVersion + " 2.46";
        MessageBoxHelper.PrepToCenterMessageBoxOnForm(this);
        MessageBox.Show(Product + Environment.NewLine +
                        copyright + Environment.NewLine +
                        description + Environment.NewLine +
                        "Supports LumaCAN 2 and 3" + Environment.NewLine +
                        aboutText,
                        UI.StringResources.CommonResources.About,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.None,
                        MessageBoxDefaultButton.Button1);
        }

    /// <summary>
    /// Opens the same form as areaDetailsToolStripMenuItem_Click, and likewise leaves
    /// ConfigurationMgr.CurrentArea unchanged.
    /// </summary>
    private void detailsToolStripMenuItem1_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaDetailForm frm = new AreaDetailForm();
        openNewForm(this, frm);
        }

    private void relaysToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaRelayListForm frm = new AreaRelayListForm();
        openNewForm(this, frm);
        }

    private void switchesToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaSwitchListForm frm = new AreaSwitchListForm();
        openNewForm(this, frm);
        }

    private void oCCToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaOccSensorListForm frm = new AreaOccSensorListForm();
        openNewForm(this, frm);
        }

    private void pCToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaPhotocellListForm frm = new AreaPhotocellListForm();
        openNewForm(this, frm);
        }

    /// <summary>
    /// Opens the language form through the same close-then-open sequence; the thread culture set in
    /// MainForm_Load is not changed here.
    /// </summary>
    private void languageToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        LanguageDefaultsForm frm = new LanguageDefaultsForm();
        openNewForm(this, frm);
        }

    private void schedulesToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        ScheduleListForm frm = new ScheduleListForm();
        openNewForm(this, frm);
        }

    private void calendarsToolStripMenuItem_Click(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        CalendarListForm frm = new CalendarListForm();
        openNewForm(this, frm);
        }

    private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
        // Application.Exit raises FormClosing on the open forms, which reaches
        // MainForm_FormClosing for this window.
        Application.Exit();
        }

    private void areasToolStripMenuItem1_MouseEnter(object sender, EventArgs e)
        {
        // The submenu is rebuilt from scratch on every hover, so it reflects Area.GetAllAreas at
        // that moment; Clear also drops the items and click handlers from the previous hover.
        areasToolStripMenuItem1.DropDownItems.Clear();
        List<Area> areas = Area.GetAllAreas();
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        // Items are collected in a standalone ToolStripItemCollection owned by a throwaway
        // ToolStrip, then added to the submenu in one AddRange call; the other builders use the
        // same pattern.
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(areaMenuSelection);
        if (areas.Count != 0)
            {
            foreach (Area a in areas)
                {
                ToolStripMenuItem menuItem = new ToolStripMenuItem();
                menuItem.Text = a.Description;
                menuItem.Click += submenuMouseClick;
                // The Tag keeps the Area itself, so items with identical descriptions still open
                // different areas. With areas "Lobby" and "Hall" the submenu gets two items; with
                // no areas it gets only the placeholder.
                menuItem.Tag = a;
                dropdownMenuItems.Add(menuItem);
                }
            areasToolStripMenuItem1.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            areasToolStripMenuItem1.DropDownItems.Add(noAreas);
            }
        }

    private void areaMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaDetailForm frm = new AreaDetailForm();
        // The form is constructed before CurrentArea is assigned, so AreaDetailForm's constructor
        // cannot depend on the chosen area; the value is in place by the time openNewForm receives
        // the form.
        ConfigurationMgr.CurrentArea = (Area)((ToolStripMenuItem)sender).Tag;
        openNewForm(this, frm);
        }

    private void areasToolStripMenuItem1_Click(object sender, EventArgs e)
        {
        areasToolStripMenuItem1.Owner.Hide();
        KeypadMgr.CloseAllFormsExceptMainForms();
        AreaListForm frm = new AreaListForm();
        openNewForm(this, frm);
        }

    private void PanelsToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
        PanelsToolStripMenuItem.DropDownItems.Clear();
    
        // Same rebuild as the Areas submenu, over RelayPanel.GetAllRelayPanels, with
        // panelSubMenuSelection as the shared click handler.
        List<RelayPanel> panels = RelayPanel.GetAllRelayPanels();
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(panelSubMenuSelection);
        if (panels.Count != 0)
            {
            ToolStripMenuItem menuItem;
            foreach (RelayPanel p in panels)
                {
                menuItem = new ToolStripMenuItem();
                menuItem.Text = p.Description;
                menuItem.Click += submenuMouseClick;       // create the link from menu item to DropDownItemClicked
                menuItem.Tag = p;                           // store reference to all needed information in the tag
                dropdownMenuItems.Add(menuItem);           // add to menu
                }
            PanelsToolStripMenuItem.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            PanelsToolStripMenuItem.DropDownItems.Add(noPanels);
            }
        }

    private void panelSubMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        RelayPanelDetailForm frm = new RelayPanelDetailForm();
        // Unlike the area path, the selected panel reaches the detail form through its RelayPanel
        // property rather than through a manager field.
        frm.RelayPanel = (RelayPanel)((ToolStripMenuItem)sender).Tag;
        openNewForm(this, frm);
        }

    private void InputsToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
        InputsToolStripMenuItem.DropDownItems.Clear();
        // Inputs merge two sources into one ILumaCanDevice list: every AI board first, then every
        // digital switch. For example, 2 boards and 3 switches give five items with the boards on
        // top.
        List<ILumaCanDevice> inputs = new List<ILumaCanDevice>();
        foreach (AIBoard ai in AIBoard.GetAllAIBoards())
            {
            inputs.Add((ILumaCanDevice) ai);
            }
        foreach (DigitalSwitch ds in DigitalSwitch.GetAllDigitalSwitches())
            {
            inputs.Add((ILumaCanDevice)ds);
            }
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(inputSubMenuSelection);
        if (inputs.Count != 0)
            {
            ToolStripMenuItem menuItem;
            foreach (ILumaCanDevice a in inputs)
                {
                menuItem = new ToolStripMenuItem();
                menuItem.Text = a.Description;
                menuItem.Click += submenuMouseClick;
                menuItem.Tag = a;
                dropdownMenuItems.Add(menuItem);
                }
            InputsToolStripMenuItem.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            InputsToolStripMenuItem.DropDownItems.Add(noInputs);
            }
        }

    private void inputSubMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        ILumaCanDevice device = (ILumaCanDevice)((ToolStripMenuItem)sender).Tag;

        // The Tag's runtime type picks the detail form. A device that is neither an AIBoard nor a
        // DigitalSwitch opens nothing, though CloseAllFormsExceptMainForms has already run.
        if (device is AIBoard)
            {
            InputDetailForm frm = new InputDetailForm();
            frm.AIBoard = (AIBoard)device;
            openNewForm(this, frm);
            }
        else
            {
            if (device is DigitalSwitch)
                {
                DigitalSwitchDetailForm frm = new DigitalSwitchDetailForm();
                frm.DigitalSwitch = (DigitalSwitch)device;
                openNewForm(this, frm);
                }
            }
        }

    private void GroupsToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
        // Groups, schedules and calendars repeat the Areas rebuild, each with its own Get-All
        // method, placeholder and click handler.
        GroupsToolStripMenuItem.DropDownItems.Clear();
        List<Group> groups = Group.GetAllGroups();
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(groupSubMenuSelection);
        if (groups.Count != 0)
            {
            ToolStripMenuItem menuItem;
            foreach (Group g in groups)
                {
                menuItem = new ToolStripMenuItem();
                menuItem.Text = g.Description;
                menuItem.Click += submenuMouseClick;
                menuItem.Tag = g;
                dropdownMenuItems.Add(menuItem);
                }
            GroupsToolStripMenuItem.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            GroupsToolStripMenuItem.DropDownItems.Add(noGroups);
            }
        }

    private void groupSubMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        GroupDetailForm frm = new GroupDetailForm();
        // The selected group is handed to the detail form through its Group property before
        // openNewForm receives the form.
        frm.Group = (Group)((ToolStripMenuItem)sender).Tag;
        openNewForm(this, frm);
        }

    private void schedulesToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
        schedulesToolStripMenuItem.DropDownItems.Clear();
        List<Schedule> schedules = Schedule.GetAllSchedules();
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(scheduleSubMenuSelection);
        if (schedules.Count != 0)
            {
            ToolStripMenuItem menuItem;
            foreach (Schedule s in schedules)
                {
                menuItem = new ToolStripMenuItem();
                menuItem.Text = s.Description;
                menuItem.Click += submenuMouseClick;
                menuItem.Tag = s;
                dropdownMenuItems.Add(menuItem);
                }
            schedulesToolStripMenuItem.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            schedulesToolStripMenuItem.DropDownItems.Add(noSchedules);
            }
        }

    private void scheduleSubMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        ScheduleDetailForm frm = new ScheduleDetailForm();
        // As with groups, the schedule from the Tag is set on the form before openNewForm.
        frm.Schedule = (Schedule)((ToolStripMenuItem)sender).Tag;
        openNewForm(this, frm);
        }

    private void calendarsToolStripMenuItem_MouseEnter(object sender, EventArgs e)
        {
        calendarsToolStripMenuItem.DropDownItems.Clear();
        List<Calendar> calendars = Calendar.GetAllCalendars();
        ToolStripItem[] dropdownItems = new ToolStripItem[0];
        System.Windows.Forms.ToolStripItemCollection dropdownMenuItems = new System.Windows.Forms.ToolStripItemCollection(new System.Windows.Forms.ToolStrip(), dropdownItems);
        EventHandler submenuMouseClick = new EventHandler(calendarSubMenuSelection);
        if (calendars.Count != 0)
            {
            ToolStripMenuItem menuItem;
            foreach (Calendar c in calendars)
                {
                menuItem = new ToolStripMenuItem();
                menuItem.Text = c.Description;
                menuItem.Click += submenuMouseClick;
                menuItem.Tag = c;
                dropdownMenuItems.Add(menuItem);
                }
            calendarsToolStripMenuItem.DropDownItems.AddRange(dropdownMenuItems);
            }
        else
            {
            calendarsToolStripMenuItem.DropDownItems.Add(noCalendars);
            }
        }

    private void calendarSubMenuSelection(object sender, EventArgs e)
        {
        KeypadMgr.CloseAllFormsExceptMainForms();
        CalendarDetailForm frm = new CalendarDetailForm();
        // The calendar from the clicked item's Tag is assigned before the form is opened, the same
        // order as the other detail forms.
        frm.Calendar = (Calendar)((ToolStripMenuItem)sender).Tag;
        openNewForm(this, frm);
        }

    private void clockToolStripMenuItem_Click(object sender, EventArgs e)
        {
        // The clock form has no submenu and takes no entity; it follows the same close-then-open
        // order as the other commands.
        KeypadMgr.CloseAllFormsExceptMainForms();
        SetClockForm frm = new SetClockForm();
        openNewForm(this, frm);
        }

    private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
        // Cancel is forced to false, so this handler never keeps the form open; only a handler
        // that runs after it on the same event could still cancel the close.
        e.Cancel = false;
        }
        }
    }
