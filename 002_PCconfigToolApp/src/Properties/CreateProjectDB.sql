CREATE TABLE DatabaseVersion (MajorVersionNumber int NOT NULL, MinorVersionNumber int NOT NULL, BuildVersionNumber int NOT NULL, RevisionVersionNumber int NOT NULL)
GO
CREATE TABLE Project (ProjectId uniqueidentifier NOT NULL PRIMARY KEY, ProjectName nvarchar(100) NOT NULL, ControlPassword nvarchar(100), ConfigPassword nvarchar(100), TimeZoneId nvarchar(100) NOT NULL, SunRiseTime datetime NOT NULL, SunSetTime datetime NOT NULL, LumicanVersion tinyint NOT NULL, IsDstUsed bit NOT NULL, SelectedCity smallint NOT NULL DEFAULT 0, Latitude smallint NOT NULL DEFAULT 45, Is24HourClockUsed bit NOT NULL DEFAULT 0, BlinkWarnEnabledDefault bit NOT NULL DEFAULT 1, BlinkOvrdDefault tinyint NOT NULL DEFAULT 120, BlinkTimeDefault tinyint NOT NULL DEFAULT 10, BlinkDelayDefault tinyint NOT NULL DEFAULT 5, EmergencyDefault tinyint NOT NULL DEFAULT 0, StaticPressureAdapter smallint NOT NULL DEFAULT 0, StaticPressureLimit smallint NOT NULL DEFAULT 0, IsSIAEnabled bit NOT NULL DEFAULT 0, IsTempDBChanged bit NOT NULL DEFAULT 0)
GO
CREATE TABLE Behavior (BehaviorId tinyint NOT NULL PRIMARY KEY)
GO
INSERT INTO Behavior (BehaviorId) VALUES (1)
GO
INSERT INTO Behavior (BehaviorId) VALUES (2)
GO
INSERT INTO Behavior (BehaviorId) VALUES (3)
GO
INSERT INTO Behavior (BehaviorId) VALUES (4)
GO
INSERT INTO Behavior (BehaviorId) VALUES (5)
GO
INSERT INTO Behavior (BehaviorId) VALUES (6)
GO
INSERT INTO Behavior (BehaviorId) VALUES (7)
GO
INSERT INTO Behavior (BehaviorId) VALUES (8)
GO
INSERT INTO Behavior (BehaviorId) VALUES (9)
GO
INSERT INTO Behavior (BehaviorId) VALUES (10)
GO
INSERT INTO Behavior (BehaviorId) VALUES (11)
GO
INSERT INTO Behavior (BehaviorId) VALUES (12)
GO
INSERT INTO Behavior (BehaviorId) VALUES (13)
GO
INSERT INTO Behavior (BehaviorId) VALUES (14)
GO
CREATE TABLE LoadShedStrategy (StrategyNumber tinyint NOT NULL PRIMARY KEY, StrategyDescription nvarchar(100) NOT NULL)
GO
INSERT INTO LoadShedStrategy (StrategyNumber, StrategyDescription) VALUES (1, 'Strategy 1')
GO
INSERT INTO LoadShedStrategy (StrategyNumber, StrategyDescription) VALUES (2, 'Strategy 2')
GO
INSERT INTO LoadShedStrategy (StrategyNumber, StrategyDescription) VALUES (3, 'Strategy 3')
GO
CREATE TABLE LoadShedStrategyType (StrategyTypeId tinyint NOT NULL PRIMARY KEY, TypeDescription nvarchar(100) NOT NULL, Enabled bit NOT NULL DEFAULT 0)
GO
INSERT INTO LoadShedStrategyType (StrategyTypeId, TypeDescription) VALUES (0, 'Non Dimming')
GO
INSERT INTO LoadShedStrategyType (StrategyTypeId, TypeDescription) VALUES (1, 'Dimming')
GO
INSERT INTO LoadShedStrategyType (StrategyTypeId, TypeDescription) VALUES (2, 'Photocell Target Level')
GO
CREATE TABLE ProjectLoadShedStrategy (StrategyNumber tinyint NOT NULL, StrategyTypeId tinyint NOT NULL, ShedSetting tinyint NOT NULL)
GO
CREATE TABLE RelayLoadShedStrategy (RelayId int NOT NULL, StrategyNumber tinyint NOT NULL, StrategyTypeId tinyint NOT NULL, ShedSetting tinyint NOT NULL, Enabled bit NOT NULL)
GO
CREATE TABLE RelayPanel (RelayPanelId smallint NOT NULL PRIMARY KEY, RelayPanelSize tinyint, LumaCANSubnet tinyint, LumaCANNodeId tinyint, RelayPanelDescription nvarchar(100), FirmwareVersionMajor tinyint, FirmwareVersionMinor tinyint, FirmwareVersionMaint tinyint, StartingChannelNumber int NOT NULL DEFAULT 0, IsPermanentTimeMaster bit NOT NULL DEFAULT 0, BACnetDeviceId int, BACnetDeviceName nvarchar(100), BACnetDeviceDescription nvarchar(100), BACnetDeviceLocation nvarchar(100), BACnetMode int, DHCPEnabled bit, StaticIP int, SubnetMask int, Gateway int, PreferredDNS int, AlternateDNS int, BACnetBMSPort int, BACnetPrivateTransferPort int)
GO
CREATE TABLE Relay (RelayId int IDENTITY(1,1) NOT NULL PRIMARY KEY, RelayPanelId smallint NOT NULL, RelayPortNumber tinyint, RelayChannel int, RelayDescription nvarchar(100), RelayType tinyint, FirmwareVersionMajor tinyint, FirmwareVersionMinor tinyint, BlinkWarnEnabled bit, BlinkOvrd tinyint, BlinkTime tinyint, BlinkDelay tinyint, Emergency tinyint, OffRelay bit, OnRelay bit, IsNormal bit NOT NULL DEFAULT 0, IsPulse bit NOT NULL DEFAULT 0, OffPulseTime int, OnPulseTime int)
GO
CREATE TABLE ChannelInfo (NodeId tinyint NOT NULL, StartingChannelNumber int NOT NULL, EndingChannelNumber int NOT NULL)
GO
CREATE TABLE DRCSmartPack (DRCSmartPackId smallint NOT NULL PRIMARY KEY, UserDefinedId smallint, LumaCANSubnet tinyint, LumaCANNodeId tinyint, ChannelNumber int, DRCSmartPackDescription nvarchar(100), DRCSmartPackSize tinyint, FirmwareVersionMajor tinyint, FirmwareVersionMinor tinyint, FirmwareVersionMaint tinyint)
GO
CREATE TABLE DRCRelay (DRCRelayId smallint NOT NULL PRIMARY KEY, DRCSmartPackId smallint NOT NULL, DRCSubnet tinyint, DRCNodeId tinyint, DRCRelayChannel int, DRCRelayDescription nvarchar(100), DRCRelayUserDescription nvarchar(100), BlinkWarnEnabled bit, BlinkOvrd tinyint, BlinkTime tinyint, BlinkDelay tinyint, AnalogOperationEnabled bit NOT NULL DEFAULT 1, DimmingMax tinyint, DimmingCutOff tinyint, DimmingMin tinyint, PartialOn tinyint, PartialOff tinyint, DemandResponseEnabled bit NOT NULL DEFAULT 1, DRSignal1 tinyint, DRSignal2 tinyint, DRSignal3 tinyint, UseSystemDefaults bit NOT NULL DEFAULT 1)
GO
CREATE TABLE AIBoard (AIBoardId smallint NOT NULL PRIMARY KEY, LumaCANSubnet tinyint, LumaCANNodeId tinyint, AIBoardDescription nvarchar(100), AIBoardSize tinyint, FirmwareVersionMajor tinyint, FirmwareVersionMinor tinyint, FirmwareVersionMaint tinyint)
GO
CREATE TABLE LVSwitch (LVSwitchId smallint NOT NULL PRIMARY KEY, AIBoardId smallint NOT NULL, UserDefinedId smallint)
GO
CREATE TABLE LVSwitchButton (LVSwitchButtonId int NOT NULL PRIMARY KEY, LVSwitchId smallint NOT NULL, AIPort tinyint, OffDelay tinyint, LVSwitchType tinyint, ButtonNumber tinyint, LVSwitchButtonDescription nvarchar(100), SwitchOverrideTime tinyint, InitialOnLevel tinyint NOT NULL DEFAULT 100)
GO
CREATE TABLE DigitalSwitch (DigitalSwitchId smallint NOT NULL PRIMARY KEY, UserDefinedId smallint, LumaCANSubnet tinyint, LumaCANNodeId tinyint, DigitalSwitchSize tinyint, DigitalSwitchDescription nvarchar(100), FirmwareVersionMajor tinyint, FirmwareVersionMinor tinyint, FirmwareVersionMaint tinyint)
GO
CREATE TABLE DigitalSwitchButton (DigitalSwitchButtonId int NOT NULL PRIMARY KEY, DigitalSwitchId smallint NOT NULL, DSSwitchButtonType tinyint, DigitalSwitchButtonNumber tinyint, DigitalSwitchButtonDescription nvarchar(100), OffDelay tinyint, SwitchOverrideTime tinyint, InitialOnLevel tinyint NOT NULL DEFAULT 100)
GO
CREATE TABLE OccupancySensor (OccupancySensorId smallint NOT NULL PRIMARY KEY, AIBoardId smallint NOT NULL, AIPort tinyint, OccupancySensorDescription nvarchar(100), OffDelay tinyint, UserDefinedId smallint, OccSensorType tinyint, InitialOnLevel tinyint NOT NULL DEFAULT 100, PartialOnLevel tinyint, PartialOffLevel tinyint)
GO
CREATE TABLE Photocell (PhotocellId smallint NOT NULL PRIMARY KEY, AIBoardId smallint NOT NULL, AIPort tinyint, PhotocellDescription nvarchar(100), UserDefinedId smallint, OffDelay tinyint, PCType tinyint, DaylightHarvestingSpeed tinyint, GuardBandSize tinyint, ClosedLoopTargetLevel tinyint, AvoidFlashMode bit)
GO
CREATE TABLE PhotocellZone (PhotocellId smallint NOT NULL, ZoneNumber tinyint NOT NULL, ZoneValueOne tinyint, ZoneValueTwo tinyint, PhotocellZoneDescription nvarchar(100))
GO
CREATE TABLE PhotocellLoadShedStrategy (PhotocellId smallint NOT NULL, StrategyNumber tinyint NOT NULL, TargetLevel tinyint NOT NULL)
GO
CREATE TABLE LoadShedTrigger (LoadShedTriggerId smallint NOT NULL PRIMARY KEY, UserDefinedId smallint, AIBoardId smallint NOT NULL, AIPort tinyint, LoadShedDescription nvarchar(100), StrategyNumber tinyint)
GO
CREATE TABLE Groups (GroupId smallint NOT NULL PRIMARY KEY, GroupDescription nvarchar(100) NOT NULL DEFAULT '', IsDimmingGroup bit NOT NULL DEFAULT 0)
GO
CREATE TABLE GroupChannelRange (GroupId smallint NOT NULL, RangeIndex tinyint NOT NULL, RangeStart smallint NOT NULL, RangeStop smallint NOT NULL)
GO
CREATE TABLE Area (AreaId smallint NOT NULL PRIMARY KEY, AreaDescription nvarchar(100), IsLoadShedArea bit NOT NULL DEFAULT 0)
GO
CREATE TABLE AreaRelays (AreaId smallint NOT NULL, RelayId int NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL)
GO
CREATE TABLE AreaDRCRelays (AreaId smallint NOT NULL, DRCRelayId smallint NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL)
GO
CREATE TABLE AreaDevices (AreaId smallint NOT NULL, DeviceId int NOT NULL, DeviceType tinyint NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL)
GO
CREATE TABLE DigitalSwitchButtonRelays (DigitalSwitchButtonId int NOT NULL, RelayId int NOT NULL)
GO
CREATE TABLE DigitalSwitchButtonDRCRelays (DigitalSwitchButtonId int NOT NULL, DRCRelayId smallint NOT NULL)
GO
CREATE TABLE DigitalSwitchButtonGroups (DigitalSwitchButtonId int NOT NULL, GroupId smallint NOT NULL)
GO
CREATE TABLE LVSwitchButtonRelays (LVSwitchButtonId int NOT NULL, RelayId int NOT NULL)
GO
CREATE TABLE LVSwitchButtonDRCRelays (LVSwitchButtonId int NOT NULL, DRCRelayId smallint NOT NULL)
GO
CREATE TABLE LVSwitchButtonGroups (LVSwitchButtonId int NOT NULL, GroupId smallint NOT NULL)
GO
CREATE TABLE OccSensorRelays (OccupancySensorId smallint NOT NULL, RelayId int NOT NULL)
GO
CREATE TABLE OccSensorDRCRelays (OccupancySensorId smallint NOT NULL, DRCRelayId smallint NOT NULL)
GO
CREATE TABLE OccupancySensorGroups (OccupancySensorId smallint NOT NULL, GroupId smallint NOT NULL)
GO
CREATE TABLE PhotocellRelays (PhotocellId smallint NOT NULL, RelayId int NOT NULL, ZoneNumber tinyint NOT NULL DEFAULT 0)
GO
CREATE TABLE PhotocellDRCRelays (PhotocellId smallint NOT NULL, DRCRelayId smallint NOT NULL, ZoneNumber tinyint NOT NULL DEFAULT 0)
GO
CREATE TABLE PhotocellGroups (PhotocellId smallint NOT NULL, GroupId smallint NOT NULL, ZoneNumber tinyint NOT NULL DEFAULT 0)
GO
CREATE TABLE Calendar (CalendarId tinyint NOT NULL PRIMARY KEY, CalendarName nvarchar(100))
GO
CREATE TABLE CalendarDates (CalendarId tinyint NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL, EffectiveStartMonth tinyint, EffectiveStartDay tinyint, EffectiveStartYear smallint, EffectiveStopMonth tinyint, EffectiveStopDay tinyint, EffectiveStopYear smallint, DateRepresentationType tinyint, WeekOrDayRepresentation tinyint, DayOfWeekRepresentation tinyint, MonthOrYearRepresentation tinyint)
GO
CREATE TABLE Schedule (ScheduleId tinyint NOT NULL PRIMARY KEY, ScheduleName nvarchar(100) NOT NULL DEFAULT '', EffectiveStartMonth tinyint, EffectiveStartDay tinyint, EffectiveStartYear smallint, EffectiveStopMonth tinyint, EffectiveStopDay tinyint, EffectiveStopYear smallint, AgendaIdMon smallint, AgendaIdTue smallint, AgendaIdWed smallint, AgendaIdThu smallint, AgendaIdFri smallint, AgendaIdSat smallint, AgendaIdSun smallint)
GO
CREATE TABLE ScheduleAreas (ScheduleId tinyint NOT NULL, AreaId smallint NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL)
GO
CREATE TABLE ScheduleCalendars (ScheduleId tinyint NOT NULL, CalendarId tinyint NOT NULL, AgendaId smallint, Priority tinyint NOT NULL)
GO
CREATE TABLE Agenda (AgendaId smallint NOT NULL PRIMARY KEY, ScheduleId tinyint NOT NULL)
GO
CREATE TABLE AgendaBehaviors (AgendaBehaviorId smallint NOT NULL PRIMARY KEY, AgendaId smallint NOT NULL, BehaviorId tinyint NOT NULL, StartHour tinyint NOT NULL, StartMin tinyint NOT NULL, SwitchDelay tinyint, OccSensorDelay tinyint, PhotocellDelay tinyint, BlinkwarnBlink tinyint, BlinkwarnOffDuration tinyint, BlinkwarnOffOverride tinyint, TransitionType tinyint NOT NULL, EmbeddedDBEntryNumber tinyint NOT NULL)
