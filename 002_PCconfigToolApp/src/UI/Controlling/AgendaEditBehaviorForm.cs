/*
 * Provides a Windows Forms dialog that edits or creates one agenda transition. A transition has a
 * behavior, a time and six override values, and the time is either a clock time or an offset with
 * a type. On Load it fills the behavior list, the time fields and the six override lists from
 * AgendaTransition, then sets isLoaded so the change handlers begin to react. OK runs Validate,
 * copies the chosen values back, and saves or creates the transition inside a progress wrapper. It
 * then re-keys the transition in Agenda.Transitions under a string built from its time and Id.
 * Callers set Agenda and AgendaTransition before the form loads, and a null TransitionTime makes
 * OK take the create path.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.Exceptions;

namespace PCconfigToolApp.UI.Controlling
{

    /// <summary>
    /// Dialog for one transition of Agenda; the edited object is AgendaTransition, changed in place
    /// on update or replaced by a newly created one on add.
    /// </summary>
    public class AgendaEditBehaviorForm : PCconfigToolApp.UI.Base.PCconfigToolBaseForm
    {
        /// <summary>
        /// Becomes true only after all three Populate calls finish, so the radio-button and
        /// text-changed handlers ignore the programmatic changes made while the controls are
        /// filled.
        /// </summary>
        private bool isLoaded = false;
        /// <summary>
        /// Holds the dictionary key computed before a failed Save. The failed attempt has already
        /// overwritten the transition's time fields, so a key recomputed on retry would be the new
        /// one; keeping the first key lets the retry remove the original entry.
        /// </summary>
        private string pendingOldId = null;
        /// <summary>
        /// Visibility table of 14 behavior rows by 6 override columns: 0 switch delay, 1 occupancy
        /// delay, 2 photocell delay, 3 blink-warn time, 4 blink-warn duration, 5 blink-warn
        /// override. Rows are read from the end of the behavior list (see
        /// domainUpDownBehavior_SelectedItemChanged), so the row index must stay within 0 to 13.
        /// </summary>
        private bool[,] BehavOptFlds = new bool[14,6] 
        { {false, true , false, false, false, false },
         {false, true , false, false, false, false },
         {false, true , false, false, false, false },
         {true , false, false, false, false, false },
         {false, false , false, true, true, true },
         {false, false, false, false, false, false },
         {false, false, false, false, false, false},
         {false, true , true , false, false, false }, 
         {false, true , true, false, false, false },
         {false, true , true, false, false, false },
         {false, false, true , false, false, false },
         {false, false, true , false, false, false },
         {false, true, false, false, false, false },
         {false, true, false, false, false, false } };

        /// <summary>
        /// Builds the controls, then replaces the designer's placeholder texts with resource
        /// strings.
        /// </summary>
        public AgendaEditBehaviorForm()
        {
            // Must come first, because every following line writes to a control that this call
            // creates.
            InitializeComponent();
            this.lblAgendaBehaviorTransitionDetail.Text = StringResources.ControlResources.AgendaBehaviorTransitionDetail;
            this.lblBehavior.Text = StringResources.ControlResources.TransitionToBehavior;
            this.rbAbsoluteTime.Text = StringResources.ControlResources.AbsoluteTime;
            this.rbOffset.Text = StringResources.ControlResources.Offset;

            this.lblSwtDelay.Text = StringResources.CommonResources.SwitchDelay;
            this.lblOccDelay.Text = StringResources.CommonResources.OccDelay;
            this.lblPCDelay.Text = StringResources.CommonResources.PCDelay;
            this.lblBWTime.Text = StringResources.CommonResources.BlinkWarnBlinkTime;
            this.lblBWDur.Text = StringResources.CommonResources.BlinkWarnDelay;
            this.lblBWOvrd.Text = StringResources.CommonResources.BlinkWarnOverride;

            this.btnOk.Text = StringResources.CommonResources.OK;
            this.btnCancel.Text = StringResources.CommonResources.Cancel;
        }

        /// <summary>
        /// Owning agenda; its Transitions dictionary is keyed by time text plus transition Id, and
        /// its Id and ScheduleId are used when creating and validating.
        /// </summary>
        public Agenda Agenda { get; set; }
        /// <summary>
        /// Transition being edited; a null TransitionTime marks a new one, which BtnDone_Click
        /// replaces with the object returned by Create.
        /// </summary>
        public AgendaTransition AgendaTransition { get; set; }

        /// <summary>
        /// Fills behaviors first, then the time fields, then the override lists, and only then sets
        /// isLoaded, so none of the filling is treated as a user edit.
        /// </summary>
        void AgendaEditBehaviorForm_Load(object sender, EventArgs e)
        {
            PopulateBehaviors();
            PopulateData();
            PopulateOverrides();
            this.isLoaded = true;
        }

        /// <summary>
        /// Lists every behavior, leaving out partial on/off behaviors unless the current project
        /// allows them. The item key is the behavior Id as a short and the text is its description.
        /// For an existing transition it selects the item whose key equals BehaviorId; if none
        /// matches, the selection is left as it is.
        /// </summary>
        void PopulateBehaviors()
        {
            List<Behavior> behaviors = Behavior.GetAllBehaviors();

            foreach (Behavior beh in behaviors)
            {
                if (Behavior.isPartialOnOffBehavior(beh.Id))
                {
                    if (Project.Current.isPartialOnOffAvailable)
                    {
                        domainUpDownBehavior.Items.Add(new HandheldUpDownItem { ShortKey = (short)beh.Id, Text = beh.Description });
                    }
                }
                else
                {
                    domainUpDownBehavior.Items.Add(new HandheldUpDownItem { ShortKey = (short)beh.Id, Text = beh.Description });
                }
            }

            // A transition with a time is an existing one, so its stored behavior is preselected.
            if (this.AgendaTransition.TransitionTime.HasValue)
            {
                int i;
                for (i = 0; i < domainUpDownBehavior.Items.Count; i++)
                {
                    HandheldUpDownItem hudi = (HandheldUpDownItem)domainUpDownBehavior.Items[i];
                    if (AgendaTransition.BehaviorId == hudi.ShortKey)
                    {
                        this.domainUpDownBehavior.SelectedIndex = i;

                        break;
                    }
                }
            }
            else
            {
                // New transitions start on the last behavior, which maps to row 0 of BehavOptFlds.
                this.domainUpDownBehavior.SelectedIndex = this.domainUpDownBehavior.Items.Count - 1;
            }
        }

        /// <summary>
        /// Sets the picker's 24- or 12-hour format from the project, then sets the radio buttons,
        /// offset fields and enabled states to match the stored transition type.
        /// </summary>
        void PopulateData()
        {
            if (Project.Current.Is24HourClockUsed)
            {
                this.dtpickerTransitionTime.CustomFormat = "H:mm";
            }
            else
            {
                this.dtpickerTransitionTime.CustomFormat = "h:mm tt";
            }

            // Absolute mode resets the offset fields and disables them, so only the time picker is
            // editable.
            if (this.AgendaTransition.TransitionTypeVal == AgendaTransition.TransitionType.Absolute)
            {
                this.rbAbsoluteTime.Checked = true;
                this.domainUpDownOffsetType.SelectedIndex = 0;
                this.numericUpDownOffsetHour.Value = 0;
                this.numericUpDownOffsetHour.Value = 0;

                this.domainUpDownOffsetType.Enabled = false;
                this.numericUpDownOffsetHour.Enabled = false;
                this.numericUpDownOffsetMin.Enabled = false;
            }
            else
            {
                this.rbOffset.Checked = true;
                // Offset type index is the enum byte value minus one, the inverse of the +1 used
                // when saving; for example, a stored byte value of 3 selects the third entry of
                // domainUpDownOffsetType.
                this.domainUpDownOffsetType.SelectedIndex = ((byte)this.AgendaTransition.TransitionTypeVal)-1;
                // In offset mode the hours and minutes of TransitionTime hold the offset itself;
                // the hour box allows at most 3 and the minute box at most 59.
                this.numericUpDownOffsetHour.Value = this.AgendaTransition.TransitionTime.Value.Hour;   //Hour
                this.numericUpDownOffsetMin.Value = this.AgendaTransition.TransitionTime.Value.Minute;   //Min

                this.dtpickerTransitionTime.Enabled = false;
            }
            // The picker always receives StartHour and StartMin on a fixed date, because only the
            // time part is read back; in offset mode it shows that value while disabled.
            DateTime dt = new DateTime(1900, 1, 1, this.AgendaTransition.StartHour, this.AgendaTransition.StartMin, 0);
            this.dtpickerTransitionTime.Value = dt;
        }

        /// <summary>
        /// For each of the six override controls, adds the option list for the project's
        /// LumicanVersion (3 or 2) and selects the entry whose key equals the stored value. It then
        /// appends NA with key 255, which is selected when the stored value is 255. For any other
        /// version only NA is added. Each selectedIndex counter ends equal to NA's index.
        /// </summary>
        void PopulateOverrides()
        {
            // Counts the items added so far; after a loop it equals the index the NA item will
            // get.
            int selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    // Version 3 uses a switch-button list that takes the version, while version 2
                    // uses the plain switch delay list.
                    List<HandheldUpDownItem> swtcDelays = ConfigurationMgrLocal.GetSwitchButtonDelays(PCconfigToolApp.Entities.Project.LumicanVersion);
                    foreach (HandheldUpDownItem hudi in swtcDelays)
                    {
                        this.dudSwtDelay.Items.Add(hudi);

                        // If several items share the stored key, the last one wins, because each
                        // match overwrites SelectedIndex.
                        if (hudi.ShortKey == this.AgendaTransition.SwitchDelay)
                        {
                            this.dudSwtDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> swtcDelay = ConfigurationMgrLocal.GetSwitchDelays();
                    foreach (HandheldUpDownItem hudi in swtcDelay)
                    {
                        this.dudSwtDelay.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.SwitchDelay)
                        {
                            this.dudSwtDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }
            //Adding the NA default value
            this.dudSwtDelay.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));
            // With five options added, selectedIndex is 5 and NA sits at index 5.
            if (this.AgendaTransition.SwitchDelay == 255)
            {
                this.dudSwtDelay.SelectedIndex = selectedIndex;
            }
            // Version 3 also adds Infinite (key 0) after NA, so for this control NA is second to
            // last; checkResetToDefaultVal relies on that order and uses Count-2.
            if (PCconfigToolApp.Entities.Project.LumicanVersion == 3)
            {
                //Adding the Time 0 value aka Infinite
                this.dudSwtDelay.Items.Add(new HandheldUpDownItem((short)0, "Infinite"));
                // Infinite sits one past NA; if an earlier option also has key 0, this later
                // assignment replaces that selection.
                if (this.AgendaTransition.SwitchDelay == 0)
                {
                    this.dudSwtDelay.SelectedIndex = selectedIndex + 1;
                }
            }

            // Counter restarts for the occupancy delay list; the same pattern then repeats for
            // each of the remaining controls.
            selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    // Version 3 fills occupancy and photocell delays from the same GetDelays list,
                    // while version 2 uses a separate list for each.
                    List<HandheldUpDownItem> occDelays = ConfigurationMgrLocal.GetDelays();
                    foreach (HandheldUpDownItem hudi in occDelays)
                    {
                        this.dudOccDelay.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.OccSensorDelay)
                        {
                            this.dudOccDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> occDelLuma2 = ConfigurationMgrLocal.GetOccDelays();
                    foreach (HandheldUpDownItem hudi in occDelLuma2)
                    {
                        this.dudOccDelay.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.OccSensorDelay)
                        {
                            this.dudOccDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }

            //Adding the NA default value
            this.dudOccDelay.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));
            // NA is appended last here, so Count-1 in checkResetToDefaultVal points at it.
            if (this.AgendaTransition.OccSensorDelay == 255)
            {
                this.dudOccDelay.SelectedIndex = selectedIndex;
            }

            selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    List<HandheldUpDownItem> pcDelays = ConfigurationMgrLocal.GetDelays();
                    foreach (HandheldUpDownItem hudi in pcDelays)
                    {
                        this.dudPCDelay.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.PhotocellDelay)
                        {
                            this.dudPCDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> pcDelLuma2 = ConfigurationMgrLocal.GetPCDelays();
                    foreach (HandheldUpDownItem hudi in pcDelLuma2)
                    {
                        this.dudPCDelay.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.PhotocellDelay)
                        {
                            this.dudPCDelay.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }

            //Adding the NA default value
            this.dudPCDelay.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));
            if (this.AgendaTransition.PhotocellDelay == 255)
            {
                this.dudPCDelay.SelectedIndex = selectedIndex;
            }

            // Blink-warn time uses its own lists for versions 3 and 2; this control is ReadOnly in
            // the designer, so it changes only by stepping.
            selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    List<HandheldUpDownItem> bwtTimeDelays = ConfigurationMgrLocal.GetBTMBlinkWarnTimes();
                    foreach (HandheldUpDownItem hudi in bwtTimeDelays)
                    {
                        this.dudBWTime.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnBlink)
                        {
                            this.dudBWTime.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> bwtTimeDelaysLuma2 = ConfigurationMgrLocal.GetBTMBlinkWarnTimesLuma2();
                    foreach (HandheldUpDownItem hudi in bwtTimeDelaysLuma2)
                    {
                        this.dudBWTime.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnBlink)
                        {
                            this.dudBWTime.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }
            //Adding the NA default value
            this.dudBWTime.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));

            if (this.AgendaTransition.BlinkwarnBlink == 255)
            {
                this.dudBWTime.SelectedIndex = selectedIndex;
            }

            // Blink-warn duration lists; this control is also ReadOnly and has no validation
            // handlers.
            selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    List<HandheldUpDownItem> bwOffDelays = ConfigurationMgrLocal.GetBTMBlinkWarnDelays();
                    foreach (HandheldUpDownItem hudi in bwOffDelays)
                    {
                        this.dudBWDur.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnOffDuration)
                        {
                            this.dudBWDur.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> bwOffDelaysLuma2 = ConfigurationMgrLocal.GetBTMBlinkWarnDelaysLuma2();
                    foreach (HandheldUpDownItem hudi in bwOffDelaysLuma2)
                    {
                        this.dudBWDur.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnOffDuration)
                        {
                            this.dudBWDur.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }
            //Adding the NA default value
            this.dudBWDur.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));
            if (this.AgendaTransition.BlinkwarnOffDuration == 255)
            {
                this.dudBWDur.SelectedIndex = selectedIndex;
            }

            // Blink-warn override lists; this control is editable and validated in the Overrides
            // region.
            selectedIndex = 0;
            switch (PCconfigToolApp.Entities.Project.LumicanVersion)
            {
                case 3:
                    List<HandheldUpDownItem> bwOvrds = ConfigurationMgrLocal.GetBlinkWarnOverrides();
                    foreach (HandheldUpDownItem hudi in bwOvrds)
                    {
                        this.dudBWOvrd.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnOffOverride)
                        {
                            this.dudBWOvrd.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
                case 2:
                    List<HandheldUpDownItem> bwOvrdDelaysLuma2 = ConfigurationMgrLocal.GetBTMBlinkWarnOverridesLuma2();
                    foreach (HandheldUpDownItem hudi in bwOvrdDelaysLuma2)
                    {
                        this.dudBWOvrd.Items.Add(hudi);

                        if (hudi.ShortKey == this.AgendaTransition.BlinkwarnOffOverride)
                        {
                            this.dudBWOvrd.SelectedIndex = selectedIndex;
                        }
                        selectedIndex++;
                    }
                    break;
            }
            //Adding the NA default value
            this.dudBWOvrd.Items.Add(new HandheldUpDownItem((short)255, StringResources.CommonResources.NA));
            if (this.AgendaTransition.BlinkwarnOffOverride == 255)
            {
                this.dudBWOvrd.SelectedIndex = selectedIndex;
            }
        }
        /// <summary>
        /// OK handler. It does nothing unless Validate passes. It reads the selected item of the
        /// behavior list and of each override list, then either updates the existing transition and
        /// re-keys it, or creates a new one and adds it. The form closes only when every step
        /// succeeds; a lost CAN message shows an error and keeps the form open for a retry.
        /// </summary>
        void BtnDone_Click(object sender, EventArgs e)
        {
            HandheldUpDownItem hudiSwt, hudiOccDelay, hudiPCDelay, hudiBWTime, hudiBWOffDur, hudiBWOvrd;
            string oldId;

            // Validate shows its own message box, so a false result just returns.
            if (Validate())
            {
                //Transition time set.
                byte newBehavior = (byte)((HandheldUpDownItem)this.domainUpDownBehavior.Items[this.domainUpDownBehavior.SelectedIndex]).ShortKey;

                //Get Overrides Selected
                hudiSwt = ((HandheldUpDownItem)this.dudSwtDelay.Items[this.dudSwtDelay.SelectedIndex]);
                // Every override control ends with at least the NA item and a selection, so these
                // indexes are expected to be valid by this point.
                hudiOccDelay = ((HandheldUpDownItem)this.dudOccDelay.Items[this.dudOccDelay.SelectedIndex]);
                hudiPCDelay = ((HandheldUpDownItem)this.dudPCDelay.Items[this.dudPCDelay.SelectedIndex]);
                hudiBWTime = ((HandheldUpDownItem)this.dudBWTime.Items[this.dudBWTime.SelectedIndex]);
                hudiBWOffDur = ((HandheldUpDownItem)this.dudBWDur.Items[this.dudBWDur.SelectedIndex]);
                hudiBWOvrd = ((HandheldUpDownItem)this.dudBWOvrd.Items[this.dudBWOvrd.SelectedIndex]);

                // Order passed to Create is occupancy, switch, blink time, photocell, blink
                // override, blink off duration, which differs from the BehavOptFlds column order;
                // reordering this array changes the meaning of the values Create receives.
                int[] overrides = new int[6] {  hudiOccDelay.ShortKey,      //Occ
                                                    hudiSwt.ShortKey,       //Delay
                                                    hudiBWTime.ShortKey,    //BW Time
                                                    hudiPCDelay.ShortKey,   //PC Delay
                                                    hudiBWOvrd.ShortKey,    //BW Override
                                                    hudiBWOffDur.ShortKey}; //BW Off Duration)

                try
                {
                    // Update path for an existing transition.
                    if (this.AgendaTransition.TransitionTime != null)
                    {
                        //Update
                        if (this.AgendaTransition.TransitionTypeVal == PCconfigToolApp.Entities.AgendaTransition.TransitionType.Absolute)
                        {
                            // Absolute transitions are keyed by 24-hour HH:mm text followed by the
                            // Id, so 07:05 gives "07:05" followed by the Id.
                            oldId = AgendaTransition.TransitionTime.Value.ToString("HH:mm") + AgendaTransition.Id;
                        }
                        else
                        {
                            // Offset transitions are keyed by their time description followed by
                            // the Id.
                            oldId = AgendaTransition.TransitionTimeDescription + AgendaTransition.Id;
                        }
                        // After an earlier failed Save the fields already hold the new values, so
                        // the key saved at that failure is used instead.
                        if (this.pendingOldId != null)
                        {
                            oldId = this.pendingOldId;
                        }

                        // Fields are overwritten before Save is attempted, which is why
                        // pendingOldId exists.
                        if (this.rbAbsoluteTime.Checked == true)
                        {
                            this.AgendaTransition.StartHour = (byte)this.dtpickerTransitionTime.Value.Hour;
                            this.AgendaTransition.StartMin = (byte)this.dtpickerTransitionTime.Value.Minute;
                            this.AgendaTransition.TransitionTypeVal = PCconfigToolApp.Entities.AgendaTransition.TransitionType.Absolute;
                        }
                        else
                        {
                            this.AgendaTransition.StartHour = (byte)this.numericUpDownOffsetHour.Value;
                            this.AgendaTransition.StartMin = (byte)this.numericUpDownOffsetMin.Value;
                            this.AgendaTransition.TransitionTypeVal = (PCconfigToolApp.Entities.AgendaTransition.TransitionType)(byte)((byte)domainUpDownOffsetType.SelectedIndex + 1);
                        }
                        // TransitionTime is rebuilt from StartHour and StartMin on a fixed date,
                        // so for offsets it carries the offset hours and minutes.
                        this.AgendaTransition.TransitionTime = new DateTime(1900, 1, 1, this.AgendaTransition.StartHour, this.AgendaTransition.StartMin, 0);
                        this.AgendaTransition.BehaviorId = newBehavior;
                        // Description is refreshed from the chosen behavior so it stays in step
                        // with BehaviorId.
                        this.AgendaTransition.Description = PCconfigToolApp.Entities.Behavior.GetBehaviorDescription(newBehavior);
                        this.AgendaTransition.SwitchDelay = (byte)hudiSwt.ShortKey;
                        this.AgendaTransition.OccSensorDelay = (byte)hudiOccDelay.ShortKey; ;
                        this.AgendaTransition.PhotocellDelay = (byte)hudiPCDelay.ShortKey;
                        this.AgendaTransition.BlinkwarnBlink = (byte)hudiBWTime.ShortKey;
                        this.AgendaTransition.BlinkwarnOffDuration = (byte)hudiBWOffDur.ShortKey;
                        this.AgendaTransition.BlinkwarnOffOverride = (byte)hudiBWOvrd.ShortKey;

                        try
                        {
                            // Save runs inside the base form's indeterminate progress helper.
                            ProcessWithIndeterminateProgress(delegate()
                            {
                                AgendaTransition.Save();
                            });
                        }
                        catch (LumaCANMessageLostException)
                        {
                            // The old key is kept, and returning leaves the dictionary entry
                            // untouched under that key until a retry succeeds.
                            this.pendingOldId = oldId;
                            MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                            return;
                        }

                        //Since it exists remove it first.
                        this.Agenda.Transitions.Remove(oldId);
                        // Key consumed; clearing it stops a later edit from reusing a stale key.
                        this.pendingOldId = null;

                        // Re-adds the transition under a key computed from its new time, so a time
                        // change moves its dictionary entry.
                        if (this.AgendaTransition.TransitionTypeVal == PCconfigToolApp.Entities.AgendaTransition.TransitionType.Absolute)
                        {
                            this.Agenda.Transitions.Add(this.AgendaTransition.TransitionTime.Value.ToString("HH:mm") + AgendaTransition.Id, this.AgendaTransition);
                        }
                        else
                        {
                            this.Agenda.Transitions.Add(this.AgendaTransition.TransitionTimeDescription + AgendaTransition.Id, this.AgendaTransition);
                        }
                    }
                    else
                    {
                        //Add the new one.
                        PCconfigToolApp.Entities.AgendaTransition.TransitionType tType;
                        // New transition: type and start time come from whichever mode radio
                        // button is checked.
                        byte stHr, stMin;
                        if (this.rbAbsoluteTime.Checked)
                        {
                            tType = PCconfigToolApp.Entities.AgendaTransition.TransitionType.Absolute;
                        }
                        else
                        {
                            // Offset type is the selected index plus one, so the first offset
                            // entry maps to enum value 1.
                            tType = (PCconfigToolApp.Entities.AgendaTransition.TransitionType)(byte)(((byte)domainUpDownOffsetType.SelectedIndex) + 1);
                        }

                        if (this.rbAbsoluteTime.Checked)
                        {
                            stHr = (byte)this.dtpickerTransitionTime.Value.Hour;
                            stMin = (byte)this.dtpickerTransitionTime.Value.Minute;
                        }
                        else
                        {
                            stHr = (byte)this.numericUpDownOffsetHour.Value;
                            stMin = (byte)this.numericUpDownOffsetMin.Value;
                        }

                        try
                        {
                            ProcessWithIndeterminateProgress(delegate()
                            {
                                // Create returns the new transition, which replaces the property
                                // so its Id and time form the dictionary key below.
                                this.AgendaTransition = AgendaTransition.Create(this.Agenda.Id.Value
                                    , stHr, stMin
                                    , newBehavior
                                    , tType, overrides);
                            });
                        }
                        catch (LumaCANMessageLostException)
                        {
                            MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                            return;
                        }

                        // Same key scheme as the update path, so later edits can find this entry
                        // with Remove.
                        if (this.AgendaTransition.TransitionTypeVal == PCconfigToolApp.Entities.AgendaTransition.TransitionType.Absolute)
                        {
                            this.Agenda.Transitions.Add(this.AgendaTransition.TransitionTime.Value.ToString("HH:mm") + AgendaTransition.Id, this.AgendaTransition);
                        }
                        else
                        {
                            this.Agenda.Transitions.Add(this.AgendaTransition.TransitionTimeDescription + AgendaTransition.Id, this.AgendaTransition);
                        }
                    }
                }
                catch (LumaCANMessageLostException)
                {
                    // Catches a LumaCANMessageLostException raised in the try block outside the
                    // two inner handlers, shows the same message and keeps the form open.
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    return;
                }
            }
            else
            {
                return;
            }

            // Reached only after a successful update or add.
            this.Close();
        }

        /// <summary>
        /// Returns false and shows a message when another transition in the agenda already has the
        /// same mode, type and start time. It also returns false when the chosen behavior does not
        /// fit the relays or groups of areas that use this agenda's schedule.
        /// </summary>
        bool Validate()
        {
            bool retValue = true;

            // Behavior Id of the current selection, used for the compatibility checks after the
            // duplicate scan.
            byte behaviorId = (byte)((HandheldUpDownItem)this.domainUpDownBehavior.Items[this.domainUpDownBehavior.SelectedIndex]).ShortKey;

            // Scans every transition of the agenda and stops at the first clash.
            foreach (var tran in Agenda.Transitions.Values)
            {
                if (this.rbAbsoluteTime.Checked)
                {
                    // Skips the transition being edited, so saving it at its own unchanged time is
                    // not a clash.
                    if (tran.Id == this.AgendaTransition.Id) continue;
                    // Absolute clash means another absolute transition with the same hour and
                    // minute.
                    if (tran.TransitionTypeVal != AgendaTransition.TransitionType.Absolute) continue;
                    if (tran.StartHour != (byte)this.dtpickerTransitionTime.Value.Hour) continue;
                    if (tran.StartMin != (byte)this.dtpickerTransitionTime.Value.Minute) continue;
                    retValue = false;
                    break;
                }
                else
                {
                    if (tran.Id == this.AgendaTransition.Id) continue;
                    // Offset clash also needs the same offset type: two offsets of 1:30 clash only
                    // if their types match.
                    if (tran.TransitionTypeVal != (PCconfigToolApp.Entities.AgendaTransition.TransitionType)(byte)(((byte)domainUpDownOffsetType.SelectedIndex) + 1)) continue;
                    if (tran.StartHour != (byte)numericUpDownOffsetHour.Value) continue;
                    if (tran.StartMin != (byte)numericUpDownOffsetMin.Value) continue;
                    retValue = false;
                    break;
                }
            }

            // A duplicate ends validation before the behavior checks.
            if (retValue == false)
            {
                MessageBox.Show(StringResources.ControlResources.DuplicateAgendaTransitionTimeError, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return retValue;
            }
            else if (PCconfigToolApp.Entities.Behavior.isPartialOnOffBehavior(behaviorId))
            {
                // Partial on/off behaviors fail if any area that uses the schedule has non-dimming
                // relays, then checks for non-dimming groups.
                Schedule schedule = Schedule.GetSchedule(Agenda.ScheduleId);
                if (schedule.UsedByAreaWithNonDimmingRelays())
                {
                    retValue = false;
                    MessageBox.Show(StringResources.ControlResources.InvalidPartialOnOffRelay, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
                else if (schedule.UsedByAreaWithNonDimmingGroups())
                {
                    retValue = false;
                    MessageBox.Show(StringResources.ControlResources.InvalidPartialOnOffGroup, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
            }
            else if (PCconfigToolApp.Entities.Behavior.isStrictNonDimmingBehavior(behaviorId))
            {
                // Strict non-dimming behaviors fail if any area that uses the schedule has dimming
                // relays, then checks for dimming groups.
                Schedule schedule = Schedule.GetSchedule(Agenda.ScheduleId);
                if (schedule.UsedByAreaWithDimmingRelays())
                {
                    retValue = false;
                    MessageBox.Show("Can not add this behavior to the schedule because this schedule is used by an area that has dimming relays.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
                else if (schedule.UsedByAreaWithDimmingGroups())
                {
                    retValue = false;
                    MessageBox.Show("Can not add this behavior to the schedule because this schedule is used by an area that has dimming groups.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                }
              }

            // True only when no clash and no incompatibility was found.
            return retValue;
        }

        /// <summary>
        /// Closes without writing anything back; Cancel does not cause validation, so invalid
        /// override text cannot block it.
        /// </summary>
        void BtnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Wired only to rbAbsoluteTime. Both radio buttons share one container, so this event
        /// fires whenever either choice changes. It enables the time picker or the three offset
        /// fields, never both.
        /// </summary>
        void RB_CheckedChanged(object sender, EventArgs e)
        {
            if (this.isLoaded)
            {
                if (this.rbAbsoluteTime.Checked == true)
                {
                    this.domainUpDownOffsetType.Enabled = false;
                    this.numericUpDownOffsetHour.Enabled = false;
                    this.numericUpDownOffsetMin.Enabled = false;
                    this.dtpickerTransitionTime.Enabled = true;
                }
                else
                {
                    this.dtpickerTransitionTime.Enabled = false;
                    this.domainUpDownOffsetType.Enabled = true;
                    this.numericUpDownOffsetHour.Enabled = true;
                    this.numericUpDownOffsetMin.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Picks the BehavOptFlds row by counting from the end of the list, shows or hides each
        /// override label and control, and resets hidden controls to NA. With 14 items and
        /// SelectedIndex 13, the index is 14 minus 13, minus 1, giving row 0, which shows only the
        /// occupancy delay.
        /// </summary>
        void domainUpDownBehavior_SelectedItemChanged(object sender, EventArgs e)
        {
            var SelectedBehaviorIndex = domainUpDownBehavior.Items.Count - domainUpDownBehavior.SelectedIndex;
            var Index = SelectedBehaviorIndex - 1;
            lblSwtDelay.Visible = BehavOptFlds[Index, 0];
            dudSwtDelay.Visible = BehavOptFlds[Index, 0];
            // Each reset follows that control's Visible change, so a hidden override is saved as
            // NA rather than a stale value.
            checkResetToDefaultVal(dudSwtDelay);
            lblOccDelay.Visible = BehavOptFlds[Index, 1];
            dudOccDelay.Visible = BehavOptFlds[Index, 1];
            checkResetToDefaultVal(dudOccDelay);
            lblPCDelay.Visible = BehavOptFlds[Index, 2];
            dudPCDelay.Visible = BehavOptFlds[Index, 2];
            checkResetToDefaultVal(dudPCDelay);
            lblBWTime.Visible = BehavOptFlds[Index, 3];
            dudBWTime.Visible = BehavOptFlds[Index, 3];
            checkResetToDefaultVal(dudBWTime);
            lblBWDur.Visible = BehavOptFlds[Index, 4];
            dudBWDur.Visible = BehavOptFlds[Index, 4];
            checkResetToDefaultVal(dudBWDur);
            lblBWOvrd.Visible = BehavOptFlds[Index, 5];
            dudBWOvrd.Visible = BehavOptFlds[Index, 5];
            checkResetToDefaultVal(dudBWOvrd);
        }

        /// <summary>
        /// Selects the NA item of a hidden override control so that BtnDone_Click reads NA for it;
        /// visible controls keep their selection.
        /// </summary>
        private void checkResetToDefaultVal(DomainUpDown theconrol)
        {
            if (!theconrol.Visible)
            {
                //reset to NA , which is last item.
                if ((theconrol.Name == "dudSwtDelay") && (PCconfigToolApp.Entities.Project.LumicanVersion == 3))
                {
                    // For the version 3 switch delay, NA is second to last because Infinite
                    // follows it.
                    if (theconrol.Items.Count != 0)
                    {
                        theconrol.SelectedIndex = theconrol.Items.Count - 2;
                    }
                    else
                    {
                        // An empty list gets no selection.
                        theconrol.SelectedIndex = -1;
                    }
                }
                else
                {
                    // In every other case NA is the last item, as added by PopulateOverrides.
                    theconrol.SelectedIndex = theconrol.Items.Count - 1;
                }
            }
        }
        #region Overrides
        /// <summary>
        /// Switch Delay
        /// </summary>
        private bool isDudSwtDelayChanged = false;
        /// <summary>
        /// Runs the shared check only after the user has typed; if validateAndSelectDomainUpDown
        /// returns false, focus stays in the control.
        /// </summary>
        void dudSwtDelay_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDudSwtDelayChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(dudSwtDelay, StringResources.ConfigResources.InvalidValueEntered);
                // Only a passing check clears the flag, so a failed value is checked again on the
                // next focus change.
                if (!e.Cancel) //valid data
                {
                    isDudSwtDelayChanged = false;
                }
            }
        }

        /// <summary>
        /// Marks the switch delay as typed into; changes made during loading are ignored because
        /// isLoaded is still false.
        /// </summary>
        void dudSwtDelay_TextChanged(object sender, EventArgs e)
        {
            if (isLoaded)
            {
                isDudSwtDelayChanged = true;
            }
        }

        /// <summary>
        /// Occupation Delay
        /// </summary>
        private bool isDudOccDelayChanged = false;
        /// <summary>
        /// Same validation as the switch delay, for the occupancy delay control.
        /// </summary>
        void dudOccDelay_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDudOccDelayChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(dudOccDelay, StringResources.ConfigResources.InvalidValueEntered);
                if (!e.Cancel) //valid data
                {
                    isDudOccDelayChanged = false;
                }
            }
        }

        /// <summary>
        /// Marks the occupancy delay as typed into after loading.
        /// </summary>
        void dudOccDelay_TextChanged(object sender, EventArgs e)
        {
            if (isLoaded)
            {
                isDudOccDelayChanged = true;
            }
        }

        /// <summary>
        /// Photocell Delay
        /// </summary>
        private bool isDudPCDelayChanged = false;
        /// <summary>
        /// Same validation for the photocell delay control.
        /// </summary>
        void dudPCDelay_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDudPCDelayChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(dudPCDelay, StringResources.ConfigResources.InvalidValueEntered);
                if (!e.Cancel) //valid data
                {
                    isDudPCDelayChanged = false;
                }
            }
        }
        /// <summary>
        /// Marks the photocell delay as typed into after loading.
        /// </summary>
        void dudPCDelay_TextChanged(object sender, EventArgs e)
        {
            if (isLoaded)
            {
                isDudPCDelayChanged = true;
            }
        }

        /// <summary>
        /// BlinkWarn Override
        /// </summary>
        private bool isDudBWOvrdChanged = false;
        /// <summary>
        /// Same validation for the blink-warn override control.
        /// </summary>
        void dudBWOvrd_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (isDudBWOvrdChanged)
            {
                e.Cancel = !ConfigurationMgrLocal.validateAndSelectDomainUpDown(dudBWOvrd, StringResources.ConfigResources.InvalidValueEntered);
                if (!e.Cancel) //valid data
                {
                    isDudBWOvrdChanged = false;
                }
            }
        }
        /// <summary>
        /// Marks the blink-warn override as typed into after loading.
        /// </summary>
        void dudBWOvrd_TextChanged(object sender, EventArgs e)
        {
            if (isLoaded)
            {
                isDudBWOvrdChanged = true;
            }
        }
        #endregion

        /// <summary>
        /// Clears any cancel request, so a failed Validating on an override control does not stop
        /// the form from closing.
        /// </summary>
        void AgendaEditBehaviorForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            e.Cancel = false;
        }

        #region desinger

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the component container when it exists, then lets the base form release its
            // own resources.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and positions the controls and wires their events. pictureBoxLogo belongs to the
        /// base form and is only brought to the front here.
        /// </summary>
        void InitializeComponent()
        {
            this.lblBehavior = new System.Windows.Forms.Label();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblAgendaBehaviorTransitionDetail = new System.Windows.Forms.Label();
            this.domainUpDownBehavior = new System.Windows.Forms.DomainUpDown();
            this.lblOccDelay = new System.Windows.Forms.Label();
            this.dudOccDelay = new System.Windows.Forms.DomainUpDown();
            this.lblBWDur = new System.Windows.Forms.Label();
            this.dudBWDur = new System.Windows.Forms.DomainUpDown();
            this.dudBWOvrd = new System.Windows.Forms.DomainUpDown();
            this.lblBWOvrd = new System.Windows.Forms.Label();
            this.dudPCDelay = new System.Windows.Forms.DomainUpDown();
            this.lblPCDelay = new System.Windows.Forms.Label();
            this.dudBWTime = new System.Windows.Forms.DomainUpDown();
            this.lblBWTime = new System.Windows.Forms.Label();
            this.dudSwtDelay = new System.Windows.Forms.DomainUpDown();
            this.lblSwtDelay = new System.Windows.Forms.Label();
            this.dtpickerTransitionTime = new System.Windows.Forms.DateTimePicker();
            this.rbAbsoluteTime = new System.Windows.Forms.RadioButton();
            this.rbOffset = new System.Windows.Forms.RadioButton();
            this.domainUpDownOffsetType = new System.Windows.Forms.DomainUpDown();
            this.numericUpDownOffsetHour = new System.Windows.Forms.NumericUpDown();
            this.numericUpDownOffsetMin = new System.Windows.Forms.NumericUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetHour)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetMin)).BeginInit();
            this.SuspendLayout();
            // 
            // lblBehavior
            // 
            this.lblBehavior.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblBehavior.Location = new System.Drawing.Point(136, 217);
            this.lblBehavior.Name = "lblBehavior";
            this.lblBehavior.Size = new System.Drawing.Size(71, 20);
            this.lblBehavior.TabIndex = 18;
            this.lblBehavior.Text = "Transition:";
            // 
            // btnOk
            // 
            this.btnOk.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnOk.Location = new System.Drawing.Point(312, 414);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(60, 20);
            this.btnOk.TabIndex = 13;
            this.btnOk.Text = "OK";
            this.btnOk.Click += new EventHandler(this.BtnDone_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnCancel.CausesValidation = false;
            this.btnCancel.Location = new System.Drawing.Point(372, 414);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(60, 20);
            this.btnCancel.TabIndex = 14;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new EventHandler(this.BtnCancel_Click);
            // 
            // lblAgendaBehaviorTransitionDetail
            // 
            this.lblAgendaBehaviorTransitionDetail.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblAgendaBehaviorTransitionDetail.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold);
            this.lblAgendaBehaviorTransitionDetail.Location = new System.Drawing.Point(133, 162);
            this.lblAgendaBehaviorTransitionDetail.Name = "lblAgendaBehaviorTransitionDetail";
            this.lblAgendaBehaviorTransitionDetail.Size = new System.Drawing.Size(320, 20);
            this.lblAgendaBehaviorTransitionDetail.TabIndex = 17;
            this.lblAgendaBehaviorTransitionDetail.Text = "Agenda Behavior Transition Detail";
            this.lblAgendaBehaviorTransitionDetail.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // domainUpDownBehavior
            // 
            this.domainUpDownBehavior.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownBehavior.Location = new System.Drawing.Point(201, 213);
            this.domainUpDownBehavior.Name = "domainUpDownBehavior";
            this.domainUpDownBehavior.ReadOnly = true;
            this.domainUpDownBehavior.Size = new System.Drawing.Size(275, 20);
            this.domainUpDownBehavior.TabIndex = 0;
            this.domainUpDownBehavior.SelectedItemChanged += new System.EventHandler(this.domainUpDownBehavior_SelectedItemChanged);
            // 
            // lblOccDelay
            // 
            this.lblOccDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblOccDelay.Location = new System.Drawing.Point(155, 345);
            this.lblOccDelay.Name = "lblOccDelay";
            this.lblOccDelay.Size = new System.Drawing.Size(66, 20);
            this.lblOccDelay.TabIndex = 16;
            this.lblOccDelay.Text = "lblOccDelay";
            // 
            // dudOccDelay
            // 
            this.dudOccDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudOccDelay.Location = new System.Drawing.Point(226, 341);
            this.dudOccDelay.Name = "dudOccDelay";
            this.dudOccDelay.Size = new System.Drawing.Size(66, 20);
            this.dudOccDelay.TabIndex = 9;
            this.dudOccDelay.TextChanged += new System.EventHandler(this.dudOccDelay_TextChanged);
            this.dudOccDelay.Validating += new System.ComponentModel.CancelEventHandler(this.dudOccDelay_Validating);
            // 
            // lblBWDur
            // 
            this.lblBWDur.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblBWDur.Location = new System.Drawing.Point(299, 347);
            this.lblBWDur.Name = "lblBWDur";
            this.lblBWDur.Size = new System.Drawing.Size(61, 20);
            this.lblBWDur.TabIndex = 15;
            this.lblBWDur.Text = "lblBWDur";
            // 
            // dudBWDur
            // 
            this.dudBWDur.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudBWDur.Location = new System.Drawing.Point(366, 341);
            this.dudBWDur.Name = "dudBWDur";
            this.dudBWDur.ReadOnly = true;
            this.dudBWDur.Size = new System.Drawing.Size(66, 20);
            this.dudBWDur.TabIndex = 10;
            // 
            // dudBWOvrd
            // 
            this.dudBWOvrd.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudBWOvrd.Location = new System.Drawing.Point(366, 373);
            this.dudBWOvrd.Name = "dudBWOvrd";
            this.dudBWOvrd.Size = new System.Drawing.Size(66, 20);
            this.dudBWOvrd.TabIndex = 12;
            this.dudBWOvrd.TextChanged += new System.EventHandler(this.dudBWOvrd_TextChanged);
            this.dudBWOvrd.Validating += new System.ComponentModel.CancelEventHandler(this.dudBWOvrd_Validating);
            // 
            // lblBWOvrd
            // 
            this.lblBWOvrd.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblBWOvrd.Location = new System.Drawing.Point(299, 377);
            this.lblBWOvrd.Name = "lblBWOvrd";
            this.lblBWOvrd.Size = new System.Drawing.Size(61, 20);
            this.lblBWOvrd.TabIndex = 13;
            this.lblBWOvrd.Text = "lblBWOvrd";
            // 
            // dudPCDelay
            // 
            this.dudPCDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudPCDelay.Location = new System.Drawing.Point(227, 373);
            this.dudPCDelay.Name = "dudPCDelay";
            this.dudPCDelay.Size = new System.Drawing.Size(66, 20);
            this.dudPCDelay.TabIndex = 11;
            this.dudPCDelay.TextChanged += new System.EventHandler(this.dudPCDelay_TextChanged);
            this.dudPCDelay.Validating += new System.ComponentModel.CancelEventHandler(this.dudPCDelay_Validating);
            // 
            // lblPCDelay
            // 
            this.lblPCDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblPCDelay.Location = new System.Drawing.Point(155, 377);
            this.lblPCDelay.Name = "lblPCDelay";
            this.lblPCDelay.Size = new System.Drawing.Size(66, 20);
            this.lblPCDelay.TabIndex = 14;
            this.lblPCDelay.Text = "lblPCDelay";
            // 
            // dudBWTime
            // 
            this.dudBWTime.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudBWTime.Location = new System.Drawing.Point(366, 309);
            this.dudBWTime.Name = "dudBWTime";
            this.dudBWTime.ReadOnly = true;
            this.dudBWTime.Size = new System.Drawing.Size(66, 20);
            this.dudBWTime.TabIndex = 8;
            // 
            // lblBWTime
            // 
            this.lblBWTime.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblBWTime.Location = new System.Drawing.Point(299, 315);
            this.lblBWTime.Name = "lblBWTime";
            this.lblBWTime.Size = new System.Drawing.Size(61, 20);
            this.lblBWTime.TabIndex = 9;
            this.lblBWTime.Text = "lblBWTime";
            // 
            // dudSwtDelay
            // 
            this.dudSwtDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dudSwtDelay.Location = new System.Drawing.Point(226, 309);
            this.dudSwtDelay.Name = "dudSwtDelay";
            this.dudSwtDelay.Size = new System.Drawing.Size(66, 20);
            this.dudSwtDelay.TabIndex = 7;
            this.dudSwtDelay.TextChanged += new System.EventHandler(this.dudSwtDelay_TextChanged);
            this.dudSwtDelay.Validating += new System.ComponentModel.CancelEventHandler(this.dudSwtDelay_Validating);
            // 
            // lblSwtDelay
            // 
            this.lblSwtDelay.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.lblSwtDelay.Location = new System.Drawing.Point(155, 313);
            this.lblSwtDelay.Name = "lblSwtDelay";
            this.lblSwtDelay.Size = new System.Drawing.Size(66, 20);
            this.lblSwtDelay.TabIndex = 10;
            this.lblSwtDelay.Text = "lblSwtDelay";
            // 
            // dtpickerTransitionTime
            // 
            this.dtpickerTransitionTime.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.dtpickerTransitionTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            this.dtpickerTransitionTime.Location = new System.Drawing.Point(296, 245);
            this.dtpickerTransitionTime.Name = "dtpickerTransitionTime";
            this.dtpickerTransitionTime.ShowUpDown = true;
            this.dtpickerTransitionTime.Size = new System.Drawing.Size(136, 20);
            this.dtpickerTransitionTime.TabIndex = 3;
            // 
            // rbAbsoluteTime
            // 
            this.rbAbsoluteTime.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.rbAbsoluteTime.Checked = true;
            this.rbAbsoluteTime.Location = new System.Drawing.Point(155, 249);
            this.rbAbsoluteTime.Name = "rbAbsoluteTime";
            this.rbAbsoluteTime.Size = new System.Drawing.Size(137, 20);
            this.rbAbsoluteTime.TabIndex = 1;
            this.rbAbsoluteTime.TabStop = true;
            this.rbAbsoluteTime.Text = "Absolute Time";
            this.rbAbsoluteTime.CheckedChanged += new System.EventHandler(this.RB_CheckedChanged);
            // 
            // rbOffset
            // 
            this.rbOffset.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.rbOffset.Location = new System.Drawing.Point(155, 281);
            this.rbOffset.Name = "rbOffset";
            this.rbOffset.Size = new System.Drawing.Size(66, 20);
            this.rbOffset.TabIndex = 2;
            this.rbOffset.Text = "Offset";
            // 
            // domainUpDownOffsetType
            // 
            this.domainUpDownOffsetType.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.domainUpDownOffsetType.Items.Add("SR+");
            this.domainUpDownOffsetType.Items.Add("SR-");
            this.domainUpDownOffsetType.Items.Add("SS+");
            this.domainUpDownOffsetType.Items.Add("SS-");
            this.domainUpDownOffsetType.Location = new System.Drawing.Point(227, 277);
            this.domainUpDownOffsetType.Name = "domainUpDownOffsetType";
            this.domainUpDownOffsetType.ReadOnly = true;
            this.domainUpDownOffsetType.Size = new System.Drawing.Size(66, 20);
            this.domainUpDownOffsetType.TabIndex = 4;
            // 
            // numericUpDownOffsetHour
            // 
            this.numericUpDownOffsetHour.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.numericUpDownOffsetHour.Location = new System.Drawing.Point(296, 277);
            this.numericUpDownOffsetHour.Maximum = new decimal(new int[] {
            3,
            0,
            0,
            0});
            this.numericUpDownOffsetHour.Name = "numericUpDownOffsetHour";
            this.numericUpDownOffsetHour.Size = new System.Drawing.Size(66, 20);
            this.numericUpDownOffsetHour.TabIndex = 5;
            // 
            // numericUpDownOffsetMin
            // 
            this.numericUpDownOffsetMin.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.numericUpDownOffsetMin.Location = new System.Drawing.Point(366, 277);
            this.numericUpDownOffsetMin.Maximum = new decimal(new int[] {
            59,
            0,
            0,
            0});
            this.numericUpDownOffsetMin.Name = "numericUpDownOffsetMin";
            this.numericUpDownOffsetMin.Size = new System.Drawing.Size(66, 20);
            this.numericUpDownOffsetMin.TabIndex = 6;
            // 
            // AgendaEditBehaviorForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(578, 514);
            this.Controls.Add(this.domainUpDownBehavior);
            this.Controls.Add(this.numericUpDownOffsetMin);
            this.Controls.Add(this.numericUpDownOffsetHour);
            this.Controls.Add(this.domainUpDownOffsetType);
            this.Controls.Add(this.rbOffset);
            this.Controls.Add(this.rbAbsoluteTime);
            this.Controls.Add(this.dtpickerTransitionTime);
            this.Controls.Add(this.dudBWTime);
            this.Controls.Add(this.lblBWTime);
            this.Controls.Add(this.dudSwtDelay);
            this.Controls.Add(this.lblSwtDelay);
            this.Controls.Add(this.dudBWOvrd);
            this.Controls.Add(this.lblBWOvrd);
            this.Controls.Add(this.dudPCDelay);
            this.Controls.Add(this.lblPCDelay);
            this.Controls.Add(this.dudBWDur);
            this.Controls.Add(this.lblBWDur);
            this.Controls.Add(this.dudOccDelay);
            this.Controls.Add(this.lblOccDelay);
            this.Controls.Add(this.lblAgendaBehaviorTransitionDetail);
            this.Controls.Add(this.lblBehavior);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AgendaEditBehaviorForm";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "";
            this.Load += new System.EventHandler(this.AgendaEditBehaviorForm_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.AgendaEditBehaviorForm_FormClosing);
            this.Controls.SetChildIndex(this.btnCancel, 0);
            this.Controls.SetChildIndex(this.btnOk, 0);
            this.Controls.SetChildIndex(this.lblBehavior, 0);
            this.Controls.SetChildIndex(this.lblAgendaBehaviorTransitionDetail, 0);
            this.Controls.SetChildIndex(this.lblOccDelay, 0);
            this.Controls.SetChildIndex(this.dudOccDelay, 0);
            this.Controls.SetChildIndex(this.lblBWDur, 0);
            this.Controls.SetChildIndex(this.dudBWDur, 0);
            this.Controls.SetChildIndex(this.lblPCDelay, 0);
            this.Controls.SetChildIndex(this.dudPCDelay, 0);
            this.Controls.SetChildIndex(this.lblBWOvrd, 0);
            this.Controls.SetChildIndex(this.dudBWOvrd, 0);
            this.Controls.SetChildIndex(this.lblSwtDelay, 0);
            this.Controls.SetChildIndex(this.dudSwtDelay, 0);
            this.Controls.SetChildIndex(this.lblBWTime, 0);
            this.Controls.SetChildIndex(this.dudBWTime, 0);
            this.Controls.SetChildIndex(this.dtpickerTransitionTime, 0);
            this.Controls.SetChildIndex(this.rbAbsoluteTime, 0);
            this.Controls.SetChildIndex(this.rbOffset, 0);
            this.Controls.SetChildIndex(this.domainUpDownOffsetType, 0);
            this.Controls.SetChildIndex(this.numericUpDownOffsetHour, 0);
            this.Controls.SetChildIndex(this.numericUpDownOffsetMin, 0);
            this.Controls.SetChildIndex(this.domainUpDownBehavior, 0);
            this.Controls.SetChildIndex(this.pictureBoxLogo, 0);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxLogo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetHour)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownOffsetMin)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Component container released in Dispose.
        /// </summary>
        System.ComponentModel.IContainer components = null;

        Label lblBehavior;
        Button btnOk;
        Button btnCancel;
        private Label lblAgendaBehaviorTransitionDetail;
        /// <summary>
        /// Behavior selector whose item order drives the BehavOptFlds row lookup.
        /// </summary>
        private DomainUpDown domainUpDownBehavior;
        private Label lblOccDelay;
        private DomainUpDown dudOccDelay;
        private Label lblBWDur;
        private DomainUpDown dudBWDur;
        private DomainUpDown dudBWOvrd;
        private Label lblBWOvrd;
        private DomainUpDown dudPCDelay;
        private Label lblPCDelay;
        private DomainUpDown dudBWTime;
        private Label lblBWTime;
        private DomainUpDown dudSwtDelay;
        private Label lblSwtDelay;
        private DateTimePicker dtpickerTransitionTime;
        private RadioButton rbAbsoluteTime;
        private RadioButton rbOffset;
        /// <summary>
        /// Offset type selector with four fixed entries; its index plus one is the stored
        /// transition type.
        /// </summary>
        private DomainUpDown domainUpDownOffsetType;
        /// <summary>
        /// Offset hours, limited to 0 through 3 in the designer.
        /// </summary>
        private NumericUpDown numericUpDownOffsetHour;
        /// <summary>
        /// Offset minutes, limited to 0 through 59 in the designer.
        /// </summary>
        private NumericUpDown numericUpDownOffsetMin;
    }
}
