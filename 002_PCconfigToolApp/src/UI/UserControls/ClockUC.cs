/*
 * Edits a project's clock settings: the time zone, its daylight saving rule, 12- or 24-hour
 * display, and sunrise and sunset taken either from a chosen city or from a latitude with hand-set
 * times. The constructor fills captions and picker lists, loads the project's time zone, fills the
 * time zone and city lists, then lets Populate set the radio buttons and pickers. It sets isLoaded
 * last, so handlers that check it ignore the changes raised during setup. BtnSet_Click reads every
 * control and, inside the parent form's progress wrapper, saves changed DST rules on the TimeZone
 * entity and passes city or latitude values to Project.UpdateProject. selectedTimezone and
 * timeZoneSelected carry the current time zone choice across rebuilds of the time zone list.
 */
using System;
using PCconfigToolApp.Exceptions;
using System.Windows.Forms;
using PCconfigToolApp.Entities;
using PCconfigToolApp.UI.Base;
using System.Collections.Generic;

namespace PCconfigToolApp.UI.UserControls
{
    /// <summary>
    /// It handles all the details about sunrise and sunset of a city. All other details regarding the timezone is retrieved from the Operating System.
    /// </summary>
    public class ClockUC : PCconfigToolBaseUserControl
    {
        private System.Windows.Forms.Timer clockUpdateTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// The constructor replaces this instance with the project's time zone before anything
        /// reads it.
        /// </summary>
        PCconfigToolApp.Entities.TimeZone currentTimeZone = new PCconfigToolApp.Entities.TimeZone();

        /// <summary>
        /// Key in the reg entry and its time zone standard name
        /// </summary>
        public static Dictionary<int, string> SupportedTimezoneSubkeys = new Dictionary<int, string>()
        {
            {1,"Eastern Standard Time"},
            {2,"Mountain Standard Time"},
            {3,"Alaskan Standard Time"},
            {4,"Central Standard Time"},
            {5,"Pacific Standard Time"},
            {6,"China Standard Time"},
            {7,"Hawaiian Standard Time"},  
            {8,"Central Standard Time (Mexico)"},
            {9,"US Eastern Standard Time"},
            {10,"US Mountain Standard Time"},
            {11,"Korea Standard Time"},
            {12,"Atlantic Standard Time"},
            {13,"Newfoundland Standard Time"}  //Added this time zone as we support MultiLanguage in the 5.7 release
        };

        /// <summary>
        /// Clock UC constructor
        /// </summary>
        public ClockUC()
        {
            // Must run first, because the captions and lists set below belong to controls that are
            // created here.
            InitializeComponent();
            tabPageClock.Text = StringResources.ControlResources.Clock;
            tabPageAstronomical.Text = StringResources.ControlResources.Astronomical;
            cb24HourClock.Text = StringResources.ControlResources.Use24HourClock;
            lblTimeZone.Text = StringResources.ControlResources.TimeZone;
            btnSet.Text = StringResources.CommonResources.Set;
            rbLatitude.Text = StringResources.ControlResources.Latitude;
            rbNearestCity.Text = StringResources.ControlResources.NearestCity;
            lblSunrise.Text = StringResources.CommonResources.Sunrise;
            lblSunset.Text = StringResources.CommonResources.Sunset;

            // "H:mm" shows 1:05 PM as 13:05, and "h:mm tt" shows it as 1:05 PM;
            // Cb24HourClock_CheckStateChanged applies the same two formats later.
            if (Project.Current != null && Project.Current.Is24HourClockUsed)
            {
                dateTimePickerSunrise.CustomFormat = "H:mm";
                dateTimePickerSunset.CustomFormat = "H:mm";
            }
            else
            {
                dateTimePickerSunrise.CustomFormat = "h:mm tt";
                dateTimePickerSunset.CustomFormat = "h:mm tt";
            }

            // New DST and region-country like year 2004
            if (Project.Current != null && !Project.Current.isExpandedTimeZoneSupportAvailable)
            {
                // Without expanded time zone support the user cannot change the daylight saving
                // flag.
                cbDayLightSavingsTime.Enabled = false;
            }
            currentTimeZone = Project.Current.TimeZone;
            // Items are added in list order, so an item's index plus one is the stored month or
            // week value (index 2 gives month 3), while day and hour items map to their index
            // directly; BtnSet_Click and updateTimeZoneSettings both depend on this.
            foreach (var month in ConfigurationMgrLocal.GetMonths())
            {
                domainUpDownDSTStartMonth.Items.Add(month);
                domainUpDownDSTEndMonth.Items.Add(month);
            }
            foreach (var week in ConfigurationMgrLocal.GetWeeks())
            {
                domainUpDownDSTStartWeek.Items.Add(week);
                domainUpDownDSTEndWeek.Items.Add(week);
            }
            foreach (var day in ConfigurationMgrLocal.GetDaysOfWeek())
            {
                domainUpDownDSTStartDay.Items.Add(day);
                domainUpDownDSTEndDay.Items.Add(day);
            }
            foreach (var hour in ConfigurationMgrLocal.GetHoursOfDay())
            {
                domainUpDownDSTStartHour.Items.Add(hour);
                domainUpDownDSTEndHour.Items.Add(hour);
            }
            // Has to come after the lists are filled, because it selects indexes inside them.
            updateTimeZoneSettings(currentTimeZone);
            // Runs while isLoaded is still false, so it selects the project's saved zone by its
            // standard name.
            PopulateTimezones();
            if (Project.Current != null)
            {
                // Overrides the checkbox state that updateTimeZoneSettings just copied from the
                // time zone entity with the project's own DST flag.
                if (Project.Current.isExpandedTimeZoneSupportAvailable)
                {
                    if (Project.Current.IsDSTUsed)
                    {
                        cbDayLightSavingsTime.Checked = true;
                    }
                    else
                    {
                        cbDayLightSavingsTime.Checked = false;
                    }
                }
            }
            // Cities must be listed before Populate, which selects a city and reads it through
            // updateCitySettings.
            PopulateCities();
            Populate();
            // Set last so that the CheckedChanged and SelectedItemChanged handlers skip the work
            // they would otherwise do during setup.
            isLoaded = true;
        }

        /// <summary>
        /// Moves focus from the control itself to its tab control.
        /// </summary>
        void ClockUC_GotFocus(object sender, EventArgs e)
        {
            tabControlClockSetup.Focus();
        }

        /// <summary>
        /// False until the constructor finishes; the handlers and PopulateTimezones use it to tell
        /// the first fill apart from later user changes.
        /// </summary>
        private bool isLoaded = false;
        private bool isAutomaticTimeUpdate = false;
        private bool isUserTimeUpdate = false;
        /// <summary>
        /// The TimeZone entity picked in the list, captured both by the Set button and by the
        /// list-all toggle.
        /// </summary>
        PCconfigToolApp.Entities.TimeZone selectedTimezone;
        //To Save the SelCk TimeZone name, In the case of cb Listalltimezones checkstate change
        private string timeZoneSelected = null;
        /// <summary>
        /// Sets the astronomical tab from the project: nearest-city mode disables the latitude and
        /// time pickers and recomputes times from the city, latitude mode enables them and loads
        /// the stored times.
        /// </summary>
        private void Populate()
        {
            if (Project.Current == null)
            {
                // Without a project the control falls back to nearest-city mode at a fixed city
                // index.
                rbNearestCity.Checked = true;
                domainUpDownCity.SelectedIndex = 78;
                updateCitySettings();
                cb24HourClock.Checked = false;
                numericUpDownLatitude.Enabled = false;
                dateTimePickerSunrise.Enabled = false;
                dateTimePickerSunset.Enabled = false;
            }
            else
            {
                cb24HourClock.Checked = Project.Current.Is24HourClockUsed;
                numericUpDownLatitude.Value = (decimal)Project.Current.Latitude;
                // A SelectedCity of 0 marks latitude mode, matching the 0 that BtnSet_Click saves
                // as the city id in that mode.
                if (Project.Current.SelectedCity != 0)
                {
                    rbNearestCity.Checked = true;
                    numericUpDownLatitude.Enabled = false;
                    dateTimePickerSunrise.Enabled = false;
                    dateTimePickerSunset.Enabled = false;
                    updateCitySettings();
                }
                else
                {
                    rbLatitude.Checked = true;
                    numericUpDownLatitude.Enabled = true;
                    dateTimePickerSunrise.Enabled = true;
                    dateTimePickerSunset.Enabled = true;
                    domainUpDownCity.Visible = false;
                    // The hidden city list still gets a valid index, so later reads of its
                    // selected item do not find it empty.
                    domainUpDownCity.SelectedIndex = 0;
                    dateTimePickerSunrise.Value = Project.currentProject.sunriseTime;
                    dateTimePickerSunset.Value = Project.currentProject.sunsetTime;
                }
            }
            isUserTimeUpdate = false;
        }



        /// <summary>
        /// Populates the timezones in the domainUpDownTimeZone with all timezones from Operating System.
        /// </summary>
        private void PopulateTimezones()
        {
            //Check Whether the Previousy set TimeZone[ToProject] is contained in the current list of SuportedTimeZones. 
            // If not set the CB listallTimeZones
            if (!isLoaded &&
                !SupportedTimezoneSubkeys.ContainsValue(Project.Current.TimeZoneStdName))
            {
                // On the first fill, if the project's zone is not a supported one, all zones are
                // listed so that it can be found and selected. The CheckStateChanged this raises
                // is ignored because isLoaded is still false.
                cbListAllTimeZones.Checked = true;
            }
            //Clears the items in the combo box and resets the selected index
            if (isLoaded)
            {
                // Mono's DomainUpDown keeps its old index through Clear, moves it on each Add and reads the item at it.
                domainUpDownTimeZone.SelectedIndex = -1;
                // Only later fills clear the list; on the first fill it is still empty.
                domainUpDownTimeZone.Items.Clear();
            }
            // A zone is shown when list-all is checked, or when its trimmed standard name is one
            // of the values in SupportedTimezoneSubkeys.
            foreach (PCconfigToolApp.Entities.TimeZone item in PCconfigToolApp.Entities.TimeZone.GetAllTimeZones())
            {
                //If the Listalltimezones is checked or the Key(Standard time zone value 'ex:US eastern' ') is present in the current project supported timezones list, include it in the Combo List
                if (cbListAllTimeZones.Checked || SupportedTimezoneSubkeys.ContainsValue(item.StandardName.Trim()))
                {
                    // Each entry keeps the TimeZone entity as its key, and the handlers read that
                    // key back to get the zone.
                    HandheldUpDownItem listItem = new HandheldUpDownItem(item, item.DisplayName.Trim());
                    domainUpDownTimeZone.Items.Add(listItem);
                    //Selec The comboTiemZone when the page is loaded, i.e. populated for the first time
                    if (!isLoaded)
                    {
                        if (Project.Current.TimeZoneStdName.Trim() == item.StandardName.Trim())
                        {
                            // The entry just added is at the last index, so this selects it when
                            // its standard name matches the project's.
                            domainUpDownTimeZone.SelectedIndex = domainUpDownTimeZone.Items.Count - 1;
                        }
                    }
                    else if ((timeZoneSelected != null) && (item.DisplayName.Trim() == timeZoneSelected))
                    {   //Select the Combobox time zone index corresponding to the prev selected index
                        // On a rebuild the zone is found again by display name, because the list
                        // contents have changed under the old index.
                        domainUpDownTimeZone.SelectedIndex = domainUpDownTimeZone.Items.Count - 1;

                    }


                }
            }
            //If 'TimeZoneSelected' name is not found, set the combo box to the fifth time zone 
            if ((domainUpDownTimeZone.SelectedIndex < 0) && (domainUpDownTimeZone.Items.Count >= 0))
            {
                // When nothing matched, for example when the remembered zone is left out of the
                // shorter supported-only list, the fifth listed entry is selected.
                domainUpDownTimeZone.SelectedIndex = 4;
            }
        }

        /// <summary>
        /// Populates all the cities in the domainUpDownCity.
        /// </summary>
        private void PopulateCities()
        {
            // Each city is selected as it is added if its CityId equals the project's
            // SelectedCity; with no project or a SelectedCity of 0 the index is left unset here.
            foreach (City item in City.GetAllCities())
            {
                domainUpDownCity.Items.Add(new HandheldUpDownItem(item, item.CityName));
                if (Project.Current != null && Project.Current.SelectedCity != 0)
                {
                    if (Project.Current.SelectedCity == item.CityId)
                    {
                        domainUpDownCity.SelectedIndex = domainUpDownCity.Items.Count - 1;
                    }
                }
            }
        }

        /// <summary>
        /// Sets the cell phone with the information supplied by the user.
        /// </summary>
        private void BtnSet_Click(object sender, EventArgs e)
        {
            // Every control value is read into a local before the delegate runs, so the delegate
            // works only from these copies and not from the controls.
            bool nearestCityChecked = rbNearestCity.Checked;
            City city = null;
            short latitude = (short)numericUpDownLatitude.Value;
            bool is24HourChecked = cb24HourClock.Checked;
            //New Code added for DST and Expended Region-Country like 2004
            HandheldUpDownItem listItemLocal = (HandheldUpDownItem)domainUpDownTimeZone.Items[domainUpDownTimeZone.SelectedIndex];
            // timezone and selectedTimezone both refer to the same entity from the selected entry;
            // the DST edits made through timezone are therefore seen through selectedTimezone too.
            PCconfigToolApp.Entities.TimeZone timezone = (PCconfigToolApp.Entities.TimeZone)listItemLocal.ObjectKey;
            selectedTimezone = (PCconfigToolApp.Entities.TimeZone)listItemLocal.ObjectKey;
            if (nearestCityChecked)
            {
                // A city is read only in nearest-city mode; in latitude mode city stays null and
                // is not used.
                HandheldUpDownItem item = (HandheldUpDownItem)domainUpDownCity.Items[domainUpDownCity.SelectedIndex];
                city = (City)item.ObjectKey;
            }
            try
            {


                PCconfigToolBaseForm topmostForm;
                try
                {
                    topmostForm = null;
                    // The hosting form is taken as either the direct parent or the parent's
                    // parent.
                    if (this.Parent is PCconfigToolBaseForm)
                    {
                        topmostForm = (PCconfigToolBaseForm)this.Parent;
                    }
                    else
                    {
                        topmostForm = ((PCconfigToolBaseForm)this.Parent.Parent);
                    }
                    DateTime newSunriseTime = dateTimePickerSunrise.Value;
                    DateTime newSunsetTime = dateTimePickerSunset.Value;
                    bool useDST = cbDayLightSavingsTime.Checked;
                    // Month and week are stored 1-based (index 0 is saved as 1), while day and
                    // hour are stored as the raw index.
                    byte selectedDstMonth = (byte)(domainUpDownDSTStartMonth.SelectedIndex + 1);
                    byte selectedDstWeek = (byte)(domainUpDownDSTStartWeek.SelectedIndex + 1);
                    byte selectedDstDay = (byte)(domainUpDownDSTStartDay.SelectedIndex);
                    byte selectedDstHour = (byte)(domainUpDownDSTStartHour.SelectedIndex);
                    byte selectedStandardMonth = (byte)(domainUpDownDSTEndMonth.SelectedIndex + 1);
                    byte selectedStandardWeek = (byte)(domainUpDownDSTEndWeek.SelectedIndex + 1);
                    byte selectedStandardDay = (byte)(domainUpDownDSTEndDay.SelectedIndex) ;
                    byte selectedStandardHour = (byte)(domainUpDownDSTEndHour.SelectedIndex);
                    topmostForm.ProcessWithIndeterminateProgress(
                    delegate()
                    {
                        bool updateDST = false;
                        // With DST on, the rule is saved when any field differs from the entity.
                        // With DST off, it is saved only when the flag itself changes, and the
                        // picker values are still written into every DST field.
                        if (useDST)
                        {
                            if (timezone.IsDSTUsed != useDST ||
                            timezone.DstMonth != selectedDstMonth ||
                            timezone.DstWeek != selectedDstWeek ||
                            timezone.DstDayofWeek != selectedDstDay ||
                            timezone.DstHour != selectedDstHour ||
                            timezone.StandardMonth != selectedStandardMonth ||
                            timezone.StandardWeek != selectedStandardWeek ||
                            timezone.StandardDayofWeek != selectedStandardDay ||
                            timezone.StandardHour != selectedStandardHour)
                            {
                                updateDST = true;
                            }
                        }
                        else if (timezone.IsDSTUsed != useDST)
                        {
                            updateDST = true;
                        }

                        if (updateDST)
                        {
                            timezone.IsDSTUsed = useDST;
                            timezone.DstMonth = selectedDstMonth;
                            timezone.DstWeek = selectedDstWeek;
                            timezone.DstDayofWeek = selectedDstDay;
                            timezone.DstHour = selectedDstHour;
                            timezone.StandardMonth = selectedStandardMonth;
                            timezone.StandardWeek = selectedStandardWeek;
                            timezone.StandardDayofWeek = selectedStandardDay;
                            timezone.StandardHour = selectedStandardHour;
                            // Saves the TimeZone entity only when updateDST is set; otherwise the
                            // entity is left unchanged.
                            timezone.Save();
                        }
                        // The project takes the selected zone whether or not its rule was saved.
                        Project.Current.TimeZone = timezone;
                        int timezoneOffsetHours;
                        int timezoneOffsetMinutes;

                        // The bias is turned into signed hour and minute offsets; see
                        // GetTimezoneOffsetMPUValues.
                        GetTimezoneOffsetMPUValues(timezone.Bias, out timezoneOffsetHours, out timezoneOffsetMinutes);

                        if (nearestCityChecked)
                        {
                            // The expanded overload also takes the from-city flag, the offset
                            // bytes and the DST flag. Because the byte cast is unchecked, an
                            // offset of -5 hours is passed as 251.
                            if (Project.Current.isExpandedTimeZoneSupportAvailable)
                            {
                                Project.UpdateProject(
                                    city.CityId,
                                    city.Latitude,
                                    city.SunriseHour,
                                    city.SunriseMinute,
                                    city.SunsetHour,
                                    city.SunsetMinute,
                                    city.SRSSDate,
                                    true,
                                    new byte[] { (byte)timezoneOffsetHours, (byte)timezoneOffsetMinutes },
                                    selectedTimezone,
                                    is24HourChecked,
                                    useDST);
                            }
                            else
                            {
                                Project.UpdateProject(
                                    city.CityId,
                                    city.Latitude,
                                    city.SunriseHour,
                                    city.SunriseMinute,
                                    city.SunsetHour,
                                    city.SunsetMinute,
                                    city.SRSSDate,
                                    selectedTimezone,
                                    is24HourChecked);
                            }
                        }
                        else
                        {
                            // Latitude mode saves city id 0 along with today's date at midnight as
                            // the sunrise and sunset date.
                            bool isFromCity = false;
                            DateTime time = DateTime.Now;
                            if (Project.Current.isExpandedTimeZoneSupportAvailable)
                            {
                                Project.UpdateProject(
                                    0,
                                    latitude,
                                    newSunriseTime.Hour,
                                    newSunriseTime.Minute,
                                    newSunsetTime.Hour,
                                    newSunsetTime.Minute,
                                    new DateTime(time.Year, time.Month, time.Day),
                                    isFromCity,
                                    new byte[] { (byte)timezoneOffsetHours, (byte)timezoneOffsetMinutes },
                                    selectedTimezone,
                                    is24HourChecked,
                                    useDST);
                            }
                            else
                            {
                                Project.UpdateProject(
                                    0,
                                    latitude,
                                    newSunriseTime.Hour,
                                    newSunriseTime.Minute,
                                    newSunsetTime.Hour,
                                    newSunsetTime.Minute,
                                    new DateTime(time.Year, time.Month, time.Day),
                                    selectedTimezone,
                                    is24HourChecked);
                            }
                        }
                    }
                    );
                }
                catch (LumaCANMessageLostException)
                {
                    // Only a lost-message exception is caught and shown to the user; any other
                    // exception leaves the handler, after the finally block has run.
                    MessageBox.Show(ConfigurationMgrLocal.GetLumaCanErrorMessage(),
                                                    string.Empty,
                                                    MessageBoxButtons.OK,
                                                    MessageBoxIcon.Error,
                                                    MessageBoxDefaultButton.Button1);
                }
            }
            finally
            {
                // Runs on every exit from the handler.
                isUserTimeUpdate = false;
            }
        }
        /// <summary>
        /// Update the clock to render in the 24 hour format.
        /// </summary>
        private void Cb24HourClock_CheckStateChanged(object sender, EventArgs e)
        {
            // Changes the project setting at once rather than waiting for Set. The constructor's
            // Populate also raises this event when it sets Checked, and then writes back the same
            // value.
            if (cb24HourClock.Checked)
            {
                dateTimePickerSunrise.CustomFormat = "H:mm";
                dateTimePickerSunset.CustomFormat = "H:mm";
                Project.Current.Is24HourClockUsed = true;
            }
            else
            {
                dateTimePickerSunrise.CustomFormat = "h:mm tt";
                dateTimePickerSunset.CustomFormat = "h:mm tt";
                Project.Current.Is24HourClockUsed = false;
            }
        }


        /// <summary>
        /// The bias is in minutes, and both parts are negated with truncating division. A bias of
        /// 300 gives -5 hours and 0 minutes; -330 gives 5 hours and 30 minutes; 210 gives -3 hours
        /// and -30 minutes.
        /// </summary>
        public static void GetTimezoneOffsetMPUValues(int timezoneBias, out int timezoneOffsetHours, out int timezoneOffsetMinutes)
        {
            timezoneOffsetHours = (timezoneBias / 60) * -1;
            timezoneOffsetMinutes = (timezoneBias % 60) * -1;
        }
        /// <summary>
        /// Only rbNearestCity is wired to this handler. Its CheckedChanged fires both when it is
        /// checked and when it is unchecked, so this one handler covers switching in either
        /// direction.
        /// </summary>
        private void RBCheckedChanged(object sender, EventArgs e)
        {
            //To avoid errors at starting time
            if (isLoaded)
            {
                if (rbNearestCity.Checked)
                {
                    numericUpDownLatitude.Enabled = false;
                    dateTimePickerSunrise.Enabled = false;
                    dateTimePickerSunset.Enabled = false;
                    domainUpDownCity.Visible = true;
                    // Switching back to city mode recomputes the times from the selected city,
                    // replacing any hand-entered times.
                    updateCitySettings();
                }
                else
                {
                    numericUpDownLatitude.Enabled = true;
                    dateTimePickerSunrise.Enabled = true;
                    dateTimePickerSunset.Enabled = true;
                    domainUpDownCity.Visible = false;
                }
            }
        }

        private void TabControlClockSetup_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Records the display name of the current zone before the list is rebuilt with or without
        /// the unsupported zones, so PopulateTimezones can reselect it.
        /// </summary>
        private void cbListAllTimeZones_CheckStateChanged(object sender, System.EventArgs e)
        {
            if (isLoaded)
            {
                if (domainUpDownTimeZone.SelectedIndex >= 0)
                {
                    HandheldUpDownItem listItemLocal = (HandheldUpDownItem)domainUpDownTimeZone.Items[domainUpDownTimeZone.SelectedIndex];
                    selectedTimezone = (PCconfigToolApp.Entities.TimeZone)listItemLocal.ObjectKey;
                    if (selectedTimezone != null && selectedTimezone.DisplayName != null)
                    {
                        timeZoneSelected = selectedTimezone.DisplayName.Trim();
                    }
                }
                PopulateTimezones();
            }

        }

        /// <summary>
        /// Reloads the DST pickers and the DST checkbox from whichever zone is now selected, so any
        /// unsaved DST edits are lost when the zone changes.
        /// </summary>
        private void domainUpDownTimeZone_SelectedItemChanged(object sender, System.EventArgs e)
        {
            // Mono raises SelectedItemChanged when PopulateTimezones resets the index to -1.
            if (domainUpDownTimeZone.SelectedIndex < 0)
            {
                // An index below zero has no item to read.
                return;
            }
            HandheldUpDownItem listItemLocal = (HandheldUpDownItem)domainUpDownTimeZone.Items[domainUpDownTimeZone.SelectedIndex];
            PCconfigToolApp.Entities.TimeZone timezone = (PCconfigToolApp.Entities.TimeZone)listItemLocal.ObjectKey;
            updateTimeZoneSettings(timezone);

        }

        /// <summary>
        /// Setup-time selections are ignored here; the constructor calls updateCitySettings itself
        /// through Populate.
        /// </summary>
        private void domainUpDownCity_SelectedItemChanged(object sender, System.EventArgs e)
        {
            if (isLoaded)
            {
                updateCitySettings();
            }
        }

        /// <summary>
        /// Builds sunrise and sunset from the city's stored date and times, passes them by
        /// reference to AstroTimeManagement.getSunriseSunset with the latitude and the current
        /// time, then puts the resulting hour and minute on today's date. It needs a city to be
        /// selected.
        /// </summary>
        private void updateCitySettings()
        {
            DateTime now = DateTime.Now;

            HandheldUpDownItem item = (HandheldUpDownItem)domainUpDownCity.SelectedItem;
            City city = (City)item.ObjectKey;
            // Seconds are always zero, matching the minute precision of the pickers.
            DateTime oldSR = new DateTime(city.SRSSDate.Year, city.SRSSDate.Month, city.SRSSDate.Day, city.SunriseHour, city.SunriseMinute, 0);
            DateTime oldSS = new DateTime(city.SRSSDate.Year, city.SRSSDate.Month, city.SRSSDate.Day, city.SunsetHour, city.SunsetMinute, 0);
            AstroTimeManagement.getSunriseSunset(city.Latitude, now, ref oldSR, ref oldSS);
            dateTimePickerSunrise.Value = new DateTime(now.Year, now.Month, now.Day, oldSR.Hour, oldSR.Minute, 0);
            dateTimePickerSunset.Value = new DateTime(now.Year, now.Month, now.Day, oldSS.Hour, oldSS.Minute, 0);
            // Shows the city's latitude as well, so the latitude box matches the city when the
            // user switches to latitude mode.
            numericUpDownLatitude.Value = (decimal)city.Latitude;

        }

        /// <summary>
        /// Copies a zone's DST rule into the pickers. Month and week are 1-based, and a value of 0
        /// falls back to the first item (DstMonth 3 selects index 2, DstMonth 0 selects index 0).
        /// Day and hour are used as indexes directly.
        /// </summary>
        private void updateTimeZoneSettings(PCconfigToolApp.Entities.TimeZone timeZone)
        {
            if (timeZone.DstMonth > 0)
            {
                domainUpDownDSTStartMonth.SelectedIndex = timeZone.DstMonth - 1;
            }
            else
            {
                domainUpDownDSTStartMonth.SelectedIndex = 0;
            }
            if (timeZone.StandardMonth > 0)
            {
                domainUpDownDSTEndMonth.SelectedIndex = timeZone.StandardMonth - 1;
            }
            else
            {
                domainUpDownDSTEndMonth.SelectedIndex = 0;
            }

            if (timeZone.DstWeek > 0)
            {
                domainUpDownDSTStartWeek.SelectedIndex = timeZone.DstWeek - 1;
            }
            else
            {
                domainUpDownDSTStartWeek.SelectedIndex = 0;
            }
            if (timeZone.StandardWeek > 0)
            {
                domainUpDownDSTEndWeek.SelectedIndex = timeZone.StandardWeek - 1;
            }
            else
            {
                domainUpDownDSTEndWeek.SelectedIndex = 0;
            }

            // Day and hour indexes are not range-checked here, so they must fit the lists filled
            // in the constructor.
            domainUpDownDSTStartDay.SelectedIndex = (int)timeZone.DstDayofWeek;
            domainUpDownDSTStartHour.SelectedIndex = timeZone.DstHour;
            domainUpDownDSTEndDay.SelectedIndex = (int)timeZone.StandardDayofWeek;
            domainUpDownDSTEndHour.SelectedIndex = timeZone.StandardHour;

            // Also sets the checkbox, so choosing a zone changes the DST flag shown.
            if (timeZone.IsDSTUsed)
            {
                cbDayLightSavingsTime.Checked = true;
            }
            else
            {
                cbDayLightSavingsTime.Checked = false;
            }

        }

        #region Component Designer generated code

        /// <summary>
        /// Holds designer components, which Dispose releases.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TabControl tabControlClockSetup;
        private System.Windows.Forms.TabPage tabPageClock;
        private System.Windows.Forms.DomainUpDown domainUpDownTimeZone;
        private System.Windows.Forms.Label lblTimeZone;
        private System.Windows.Forms.TabPage tabPageAstronomical;
        private System.Windows.Forms.DateTimePicker dateTimePickerSunset;
        private System.Windows.Forms.DateTimePicker dateTimePickerSunrise;
        private System.Windows.Forms.DomainUpDown domainUpDownCity;
        private System.Windows.Forms.Label lblSunrise;
        private System.Windows.Forms.Label lblSunset;
        private PCconfigToolBaseCheckBox cb24HourClock;
        private System.Windows.Forms.RadioButton rbLatitude;
        private System.Windows.Forms.RadioButton rbNearestCity;
        private System.Windows.Forms.NumericUpDown numericUpDownLatitude;
        internal System.Windows.Forms.Button btnSet;
        private PCconfigToolBaseCheckBox cbListAllTimeZones;
        private PCconfigToolBaseCheckBox cbDayLightSavingsTime;
        private System.Windows.Forms.Label lblDayLightSavingsStart;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTStartWeek;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTStartMonth;
        private System.Windows.Forms.Label lblDayLightSavingsEnd;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTStartDay;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTStartHour;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTEndHour;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTEndDay;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTEndWeek;
        private System.Windows.Forms.DomainUpDown domainUpDownDSTEndMonth;

        /// <summary>
        /// Releases the designer components only on an explicit dispose, then disposes the base
        /// control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the two tabs and their controls. The DST pickers start disabled and read-only,
        /// latitude is limited to -90 through 90 with -90 as its initial value, and the sunrise and
        /// sunset pickers use custom formats shown as up-down spinners.
        /// </summary>
        private void InitializeComponent()
        {
            this.tabControlClockSetup = new System.Windows.Forms.TabControl();
            this.tabPageClock = new System.Windows.Forms.TabPage();
            this.label5 = new System.Windows.Forms.Label();
            this.domainUpDownDSTEndHour = new System.Windows.Forms.DomainUpDown();
            this.label6 = new System.Windows.Forms.Label();
            this.domainUpDownDSTEndDay = new System.Windows.Forms.DomainUpDown();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.domainUpDownDSTEndWeek = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownDSTEndMonth = new System.Windows.Forms.DomainUpDown();
            this.label4 = new System.Windows.Forms.Label();
            this.domainUpDownDSTStartHour = new System.Windows.Forms.DomainUpDown();
            this.label3 = new System.Windows.Forms.Label();
            this.domainUpDownDSTStartDay = new System.Windows.Forms.DomainUpDown();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.domainUpDownDSTStartWeek = new System.Windows.Forms.DomainUpDown();
            this.domainUpDownDSTStartMonth = new System.Windows.Forms.DomainUpDown();
            this.lblDayLightSavingsEnd = new System.Windows.Forms.Label();
            this.lblDayLightSavingsStart = new System.Windows.Forms.Label();
            this.cbDayLightSavingsTime = new PCconfigToolBaseCheckBox();
            this.cbListAllTimeZones = new PCconfigToolBaseCheckBox();
            this.cb24HourClock = new PCconfigToolBaseCheckBox();
            this.domainUpDownTimeZone = new System.Windows.Forms.DomainUpDown();
            this.lblTimeZone = new System.Windows.Forms.Label();
            this.tabPageAstronomical = new System.Windows.Forms.TabPage();
            this.numericUpDownLatitude = new System.Windows.Forms.NumericUpDown();
            this.rbLatitude = new System.Windows.Forms.RadioButton();
            this.rbNearestCity = new System.Windows.Forms.RadioButton();
            this.dateTimePickerSunset = new System.Windows.Forms.DateTimePicker();
            this.dateTimePickerSunrise = new System.Windows.Forms.DateTimePicker();
            this.domainUpDownCity = new System.Windows.Forms.DomainUpDown();
            this.lblSunrise = new System.Windows.Forms.Label();
            this.lblSunset = new System.Windows.Forms.Label();
            this.btnSet = new System.Windows.Forms.Button();
            this.tabControlClockSetup.SuspendLayout();
            this.tabPageClock.SuspendLayout();
            this.tabPageAstronomical.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownLatitude)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControlClockSetup
            // 
            this.tabControlClockSetup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControlClockSetup.Controls.Add(this.tabPageClock);
            this.tabControlClockSetup.Controls.Add(this.tabPageAstronomical);
            this.tabControlClockSetup.Location = new System.Drawing.Point(0, 3);
            this.tabControlClockSetup.Name = "tabControlClockSetup";
            this.tabControlClockSetup.SelectedIndex = 0;
            this.tabControlClockSetup.Size = new System.Drawing.Size(303, 198);
            this.tabControlClockSetup.TabIndex = 0;
            this.tabControlClockSetup.SelectedIndexChanged += new System.EventHandler(this.TabControlClockSetup_SelectedIndexChanged);
            // 
            // tabPageClock
            // 
            this.tabPageClock.Controls.Add(this.label5);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTEndHour);
            this.tabPageClock.Controls.Add(this.label6);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTEndDay);
            this.tabPageClock.Controls.Add(this.label7);
            this.tabPageClock.Controls.Add(this.label8);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTEndWeek);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTEndMonth);
            this.tabPageClock.Controls.Add(this.label4);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTStartHour);
            this.tabPageClock.Controls.Add(this.label3);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTStartDay);
            this.tabPageClock.Controls.Add(this.label2);
            this.tabPageClock.Controls.Add(this.label1);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTStartWeek);
            this.tabPageClock.Controls.Add(this.domainUpDownDSTStartMonth);
            this.tabPageClock.Controls.Add(this.lblDayLightSavingsEnd);
            this.tabPageClock.Controls.Add(this.lblDayLightSavingsStart);
            this.tabPageClock.Controls.Add(this.cbDayLightSavingsTime);
            this.tabPageClock.Controls.Add(this.cbListAllTimeZones);
            this.tabPageClock.Controls.Add(this.cb24HourClock);
            this.tabPageClock.Controls.Add(this.domainUpDownTimeZone);
            this.tabPageClock.Controls.Add(this.lblTimeZone);
            this.tabPageClock.Location = new System.Drawing.Point(4, 22);
            this.tabPageClock.Name = "tabPageClock";
            this.tabPageClock.Size = new System.Drawing.Size(295, 172);
            this.tabPageClock.TabIndex = 0;
            this.tabPageClock.Text = "Time Clock";
            // 
            // label5
            // 
            this.label5.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label5.Location = new System.Drawing.Point(240, 124);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(52, 16);
            this.label5.TabIndex = 25;
            this.label5.Text = "Hour";
            // 
            // domainUpDownDSTEndHour
            // 
            this.domainUpDownDSTEndHour.Enabled = false;
            this.domainUpDownDSTEndHour.Location = new System.Drawing.Point(240, 144);
            this.domainUpDownDSTEndHour.Name = "domainUpDownDSTEndHour";
            this.domainUpDownDSTEndHour.ReadOnly = true;
            this.domainUpDownDSTEndHour.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTEndHour.TabIndex = 24;
            // 
            // label6
            // 
            this.label6.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label6.Location = new System.Drawing.Point(150, 124);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(52, 16);
            this.label6.TabIndex = 23;
            this.label6.Text = "Day";
            // 
            // domainUpDownDSTEndDay
            // 
            this.domainUpDownDSTEndDay.Enabled = false;
            this.domainUpDownDSTEndDay.Location = new System.Drawing.Point(150, 144);
            this.domainUpDownDSTEndDay.Name = "domainUpDownDSTEndDay";
            this.domainUpDownDSTEndDay.ReadOnly = true;
            this.domainUpDownDSTEndDay.Size = new System.Drawing.Size(89, 20);
            this.domainUpDownDSTEndDay.TabIndex = 22;
            // 
            // label7
            // 
            this.label7.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label7.Location = new System.Drawing.Point(209, 84);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(52, 18);
            this.label7.TabIndex = 21;
            this.label7.Text = "Week";
            // 
            // label8
            // 
            this.label8.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label8.Location = new System.Drawing.Point(149, 84);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(52, 18);
            this.label8.TabIndex = 20;
            this.label8.Text = "Month";
            // 
            // domainUpDownDSTEndWeek
            // 
            this.domainUpDownDSTEndWeek.Enabled = false;
            this.domainUpDownDSTEndWeek.Location = new System.Drawing.Point(208, 101);
            this.domainUpDownDSTEndWeek.Name = "domainUpDownDSTEndWeek";
            this.domainUpDownDSTEndWeek.ReadOnly = true;
            this.domainUpDownDSTEndWeek.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTEndWeek.TabIndex = 19;
            // 
            // domainUpDownDSTEndMonth
            // 
            this.domainUpDownDSTEndMonth.Enabled = false;
            this.domainUpDownDSTEndMonth.Location = new System.Drawing.Point(150, 101);
            this.domainUpDownDSTEndMonth.Name = "domainUpDownDSTEndMonth";
            this.domainUpDownDSTEndMonth.ReadOnly = true;
            this.domainUpDownDSTEndMonth.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTEndMonth.TabIndex = 18;
            // 
            // label4
            // 
            this.label4.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label4.Location = new System.Drawing.Point(93, 124);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(52, 16);
            this.label4.TabIndex = 17;
            this.label4.Text = "Hour";
            // 
            // domainUpDownDSTStartHour
            // 
            this.domainUpDownDSTStartHour.Enabled = false;
            this.domainUpDownDSTStartHour.Location = new System.Drawing.Point(93, 144);
            this.domainUpDownDSTStartHour.Name = "domainUpDownDSTStartHour";
            this.domainUpDownDSTStartHour.ReadOnly = true;
            this.domainUpDownDSTStartHour.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTStartHour.TabIndex = 16;
            // 
            // label3
            // 
            this.label3.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label3.Location = new System.Drawing.Point(3, 124);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(52, 16);
            this.label3.TabIndex = 15;
            this.label3.Text = "Day";
            // 
            // domainUpDownDSTStartDay
            // 
            this.domainUpDownDSTStartDay.Enabled = false;
            this.domainUpDownDSTStartDay.Location = new System.Drawing.Point(3, 144);
            this.domainUpDownDSTStartDay.Name = "domainUpDownDSTStartDay";
            this.domainUpDownDSTStartDay.ReadOnly = true;
            this.domainUpDownDSTStartDay.Size = new System.Drawing.Size(89, 20);
            this.domainUpDownDSTStartDay.TabIndex = 14;
            // 
            // label2
            // 
            this.label2.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label2.Location = new System.Drawing.Point(62, 84);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(52, 18);
            this.label2.TabIndex = 13;
            this.label2.Text = "Week";
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Tahoma", 8F);
            this.label1.Location = new System.Drawing.Point(2, 84);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(52, 18);
            this.label1.TabIndex = 12;
            this.label1.Text = "Month";
            // 
            // domainUpDownDSTStartWeek
            // 
            this.domainUpDownDSTStartWeek.Enabled = false;
            this.domainUpDownDSTStartWeek.Location = new System.Drawing.Point(61, 101);
            this.domainUpDownDSTStartWeek.Name = "domainUpDownDSTStartWeek";
            this.domainUpDownDSTStartWeek.ReadOnly = true;
            this.domainUpDownDSTStartWeek.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTStartWeek.TabIndex = 11;
            // 
            // domainUpDownDSTStartMonth
            // 
            this.domainUpDownDSTStartMonth.Enabled = false;
            this.domainUpDownDSTStartMonth.Location = new System.Drawing.Point(3, 101);
            this.domainUpDownDSTStartMonth.Name = "domainUpDownDSTStartMonth";
            this.domainUpDownDSTStartMonth.ReadOnly = true;
            this.domainUpDownDSTStartMonth.Size = new System.Drawing.Size(52, 20);
            this.domainUpDownDSTStartMonth.TabIndex = 10;
            // 
            // lblDayLightSavingsEnd
            // 
            this.lblDayLightSavingsEnd.Font = new System.Drawing.Font("Tahoma", 7F);
            this.lblDayLightSavingsEnd.Location = new System.Drawing.Point(149, 69);
            this.lblDayLightSavingsEnd.Name = "lblDayLightSavingsEnd";
            this.lblDayLightSavingsEnd.Size = new System.Drawing.Size(140, 20);
            this.lblDayLightSavingsEnd.TabIndex = 9;
            this.lblDayLightSavingsEnd.Text = "Daylight Savings Time Ends";
            // 
            // lblDayLightSavingsStart
            // 
            this.lblDayLightSavingsStart.Font = new System.Drawing.Font("Tahoma", 7F);
            this.lblDayLightSavingsStart.Location = new System.Drawing.Point(3, 69);
            this.lblDayLightSavingsStart.Name = "lblDayLightSavingsStart";
            this.lblDayLightSavingsStart.Size = new System.Drawing.Size(140, 20);
            this.lblDayLightSavingsStart.TabIndex = 8;
            this.lblDayLightSavingsStart.Text = "Daylight Savings Time Begins";
            // 
            // cbDayLightSavingsTime
            // 
            this.cbDayLightSavingsTime.Location = new System.Drawing.Point(6, 48);
            this.cbDayLightSavingsTime.Name = "cbDayLightSavingsTime";
            this.cbDayLightSavingsTime.Size = new System.Drawing.Size(179, 17);
            this.cbDayLightSavingsTime.TabIndex = 7;
            this.cbDayLightSavingsTime.Text = "Uses Daylight Savings Time";
            // 
            // cbListAllTimeZones
            // 
            this.cbListAllTimeZones.Location = new System.Drawing.Point(137, 9);
            this.cbListAllTimeZones.Name = "cbListAllTimeZones";
            this.cbListAllTimeZones.Size = new System.Drawing.Size(152, 14);
            this.cbListAllTimeZones.TabIndex = 0;
            this.cbListAllTimeZones.Text = "List All Time Zones";
            this.cbListAllTimeZones.CheckStateChanged += new System.EventHandler(this.cbListAllTimeZones_CheckStateChanged);
            // 
            // cb24HourClock
            // 
            this.cb24HourClock.Location = new System.Drawing.Point(6, 3);
            this.cb24HourClock.Name = "cb24HourClock";
            this.cb24HourClock.Size = new System.Drawing.Size(108, 20);
            this.cb24HourClock.TabIndex = 5;
            this.cb24HourClock.Text = "24 Hour Clock";
            this.cb24HourClock.CheckStateChanged += new System.EventHandler(this.Cb24HourClock_CheckStateChanged);
            // 
            // domainUpDownTimeZone
            // 
            this.domainUpDownTimeZone.Location = new System.Drawing.Point(93, 26);
            this.domainUpDownTimeZone.Name = "domainUpDownTimeZone";
            this.domainUpDownTimeZone.ReadOnly = true;
            this.domainUpDownTimeZone.Size = new System.Drawing.Size(187, 20);
            this.domainUpDownTimeZone.TabIndex = 1;
            this.domainUpDownTimeZone.SelectedItemChanged += new System.EventHandler(this.domainUpDownTimeZone_SelectedItemChanged);
            // 
            // lblTimeZone
            // 
            this.lblTimeZone.Location = new System.Drawing.Point(3, 26);
            this.lblTimeZone.Name = "lblTimeZone";
            this.lblTimeZone.Size = new System.Drawing.Size(96, 20);
            this.lblTimeZone.TabIndex = 6;
            this.lblTimeZone.Text = "Time Zone";
            // 
            // tabPageAstronomical
            // 
            this.tabPageAstronomical.Controls.Add(this.numericUpDownLatitude);
            this.tabPageAstronomical.Controls.Add(this.rbLatitude);
            this.tabPageAstronomical.Controls.Add(this.rbNearestCity);
            this.tabPageAstronomical.Controls.Add(this.dateTimePickerSunset);
            this.tabPageAstronomical.Controls.Add(this.dateTimePickerSunrise);
            this.tabPageAstronomical.Controls.Add(this.domainUpDownCity);
            this.tabPageAstronomical.Controls.Add(this.lblSunrise);
            this.tabPageAstronomical.Controls.Add(this.lblSunset);
            this.tabPageAstronomical.Location = new System.Drawing.Point(4, 22);
            this.tabPageAstronomical.Name = "tabPageAstronomical";
            this.tabPageAstronomical.Size = new System.Drawing.Size(295, 172);
            this.tabPageAstronomical.TabIndex = 1;
            this.tabPageAstronomical.Text = "Astronomical Clock";
            // 
            // numericUpDownLatitude
            // 
            this.numericUpDownLatitude.Location = new System.Drawing.Point(149, 34);
            this.numericUpDownLatitude.Maximum = new decimal(new int[] {
            90,
            0,
            0,
            0});
            this.numericUpDownLatitude.Minimum = new decimal(new int[] {
            90,
            0,
            0,
            -2147483648});
            this.numericUpDownLatitude.Name = "numericUpDownLatitude";
            this.numericUpDownLatitude.Size = new System.Drawing.Size(60, 20);
            this.numericUpDownLatitude.TabIndex = 11;
            this.numericUpDownLatitude.Value = new decimal(new int[] {
            90,
            0,
            0,
            -2147483648});
            // 
            // rbLatitude
            // 
            this.rbLatitude.Location = new System.Drawing.Point(8, 38);
            this.rbLatitude.Name = "rbLatitude";
            this.rbLatitude.Size = new System.Drawing.Size(129, 20);
            this.rbLatitude.TabIndex = 8;
            this.rbLatitude.Text = "Latitude";
            // 
            // rbNearestCity
            // 
            this.rbNearestCity.Checked = true;
            this.rbNearestCity.Location = new System.Drawing.Point(8, 8);
            this.rbNearestCity.Name = "rbNearestCity";
            this.rbNearestCity.Size = new System.Drawing.Size(135, 20);
            this.rbNearestCity.TabIndex = 7;
            this.rbNearestCity.TabStop = true;
            this.rbNearestCity.Text = "Nearest City";
            this.rbNearestCity.CheckedChanged += new System.EventHandler(this.RBCheckedChanged);
            // 
            // dateTimePickerSunset
            // 
            this.dateTimePickerSunset.Enabled = false;
            this.dateTimePickerSunset.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            this.dateTimePickerSunset.Location = new System.Drawing.Point(149, 92);
            this.dateTimePickerSunset.Name = "dateTimePickerSunset";
            this.dateTimePickerSunset.ShowUpDown = true;
            this.dateTimePickerSunset.Size = new System.Drawing.Size(118, 20);
            this.dateTimePickerSunset.TabIndex = 13;
            // 
            // dateTimePickerSunrise
            // 
            this.dateTimePickerSunrise.Enabled = false;
            this.dateTimePickerSunrise.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            this.dateTimePickerSunrise.Location = new System.Drawing.Point(149, 64);
            this.dateTimePickerSunrise.Name = "dateTimePickerSunrise";
            this.dateTimePickerSunrise.ShowUpDown = true;
            this.dateTimePickerSunrise.Size = new System.Drawing.Size(118, 20);
            this.dateTimePickerSunrise.TabIndex = 12;
            // 
            // domainUpDownCity
            // 
            this.domainUpDownCity.Location = new System.Drawing.Point(149, 4);
            this.domainUpDownCity.Name = "domainUpDownCity";
            this.domainUpDownCity.ReadOnly = true;
            this.domainUpDownCity.Size = new System.Drawing.Size(135, 20);
            this.domainUpDownCity.TabIndex = 9;
            this.domainUpDownCity.SelectedItemChanged += new System.EventHandler(this.domainUpDownCity_SelectedItemChanged);
            // 
            // lblSunrise
            // 
            this.lblSunrise.Location = new System.Drawing.Point(28, 68);
            this.lblSunrise.Name = "lblSunrise";
            this.lblSunrise.Size = new System.Drawing.Size(115, 20);
            this.lblSunrise.TabIndex = 14;
            this.lblSunrise.Text = "Sunrise";
            // 
            // lblSunset
            // 
            this.lblSunset.Location = new System.Drawing.Point(28, 92);
            this.lblSunset.Name = "lblSunset";
            this.lblSunset.Size = new System.Drawing.Size(115, 20);
            this.lblSunset.TabIndex = 15;
            this.lblSunset.Text = "Sunset";
            // 
            // btnSet
            // 
            this.btnSet.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.btnSet.Location = new System.Drawing.Point(109, 207);
            this.btnSet.Name = "btnSet";
            this.btnSet.Size = new System.Drawing.Size(72, 20);
            this.btnSet.TabIndex = 1;
            this.btnSet.Text = "Set";
            this.btnSet.Click += new System.EventHandler(this.BtnSet_Click);
            // 
            // ClockUC
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.btnSet);
            this.Controls.Add(this.tabControlClockSetup);
            this.Name = "ClockUC";
            this.Size = new System.Drawing.Size(312, 254);
            this.GotFocus += new System.EventHandler(this.ClockUC_GotFocus);
            this.tabControlClockSetup.ResumeLayout(false);
            this.tabPageClock.ResumeLayout(false);
            this.tabPageAstronomical.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownLatitude)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
