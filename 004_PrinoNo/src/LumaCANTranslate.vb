''' <summary>
''' Gathers the numbers of the Luma CAN protocol as enumerations nested in one class, plus a small
''' ChannelLevel holder. Several enums are bit fields at fixed positions (Priority bits 27–28,
''' LumaMessageType 23–26, LumaSubCommand 19–22, most Flags 16–18, Routing 13–15), so one member of
''' each can be Or-ed into one word. The Decrypt enums hold the same fields as the small indices
''' read back out of such a word. The rest number device properties, database sub-properties, device
''' types, queries and error codes. There is no state or call order, but implicit members take the
''' previous value plus one, so reordering lines changes values, and many names share a value.
''' </summary>
Public Class LumaCANTranslate

#Region "LumaCanTranslate Class Enumeration - Luma Protocol"
    Enum MsgTypes
        ReplyExpected
        Noreply
    End Enum
    ''' <summary>
    ''' Takes the top two values of one byte, 254 and 255.
    ''' </summary>
    Enum MsgTypeHotKeys
        MultiCast = 254
        BroadCast = 255
    End Enum
    ''' <summary>
    ''' Message-type field at bits 23 to 26: each member is its index times 8388608 (2^23), so Room
    ''' is 6 × 8388608 = 50331648 and Miscellaneous is 15 × 8388608 = 125829120, the largest index
    ''' four bits can hold.
    ''' </summary>
    Friend Enum LumaMessageType
        Dimmer = 0
        Group = 8388608
        Panel = 16777216
        Sensors = 25165824
        EnergyManagement = 33554432
        Time = 41943040
        Room = 50331648
        Node = 58720256
        Memory = 67108864
        Security = 75497472
        Router = 83886080
        Miscellaneous = 125829120
    End Enum
    ''' <summary>
    ''' The same message types as bare indices, equal to LumaMessageType shifted right 23 bits; a
    ''' received word w gives (w &gt;&gt; 23) And 15, so 50331648 yields 6, Room. Indices 11 to 14
    ''' have no name, and the order here has to stay in step with LumaMessageType or the two stop
    ''' agreeing.
    ''' </summary>
    Friend Enum DecryptLumaMessageType
        Dimmer 'Relay Controls
        Group
        Panel
        Sensors
        EnergyManagement
        Time
        Room
        Node
        Memory
        Security
        Router
        Miscellaneous = 15
    End Enum
    ''' <summary>
    ''' Sub-command indices as read back from bits 19 to 22, equal to LumaSubCommand divided by
    ''' 524288: NodeIDReply 1048576 / 524288 = 2, DimmerStatusReply 3145728 / 524288 = 6,
    ''' PropertyReply 4194304 / 524288 = 8. DimmerStatus and PropertyWriteAcknowledge share 6, so
    ''' the sub-command alone cannot tell them apart.
    ''' </summary>
    Friend Enum DecryptLumaSubCommand
        NodeIdReply = 2 '00000010
        DimmerStatus = 6 '0000 0110
        PropertyWriteAcknowledge = 6 '00000110
        PropertyReply = 8 '00001000
    End Enum
    ''' <summary>
    ''' Two-bit priority field at bits 27 and 28, in steps of 134217728 (2^27): High 0, RealTime 1,
    ''' NecessaryBK 2, UnNecessaryBK 3. Combined example: RealTime Or Room Or PropertyQuery Or
    ''' ResponseExpected = 134217728 + 50331648 + 3670016 + 131072 = 188350464, and reading back,
    ''' (188350464 &gt;&gt; 23) And 15 = 6 and (188350464 &gt;&gt; 19) And 15 = 7.
    ''' </summary>
    Friend Enum Priority
        High = 0
        RealTime = 134217728
        NecessaryBK = 268435456
        UnNecessaryBK = 402653184
    End Enum
    ''' <summary>
    ''' Three-bit routing field at bits 13 to 15, each member 0 to 6 times 8192 (2^13);
    ''' ExplicitBroadcast is 6 × 8192 = 49152, and index 7 (57344) has no name.
    ''' </summary>
    Friend Enum Routing
        NonRouted = 0
        Routed = 8192
        RouterToRouter = 16384
        LocalInherentBroadcastAllSubnets = 24576
        RoutedInherentBroadcastAllSubnets = 32768
        InherentBroadcastLocalSubnetOnly = 40960
        ExplicitBroadcast = 49152
    End Enum
    ''' <summary>
    ''' BasicSendLink is 31, all five of bits 0 to 4 set.
    ''' </summary>
    Friend Enum Linking
        NonLinked = 0
        BasicSendLink = 31
    End Enum
    ''' <summary>
    ''' Four-bit sub-command field at bits 19 to 22, each member an index times 524288 (2^19):
    ''' DimmerStatusQuery is 5 × 524288 = 2621440, LumaCanAcknowledgment 14 × 524288 = 7340032.
    ''' Indices are reused across message families, so loadShed, DimmerTimedOff and NodeIDReply are
    ''' all 1048576, and converting such a value back to a name returns just one of them.
    ''' </summary>
    Friend Enum LumaSubCommand
        DimmerFadeGo = 0
        loadShed = 1048576
        DimmerFade = 524288
        DimmerTimedOff = 1048576
        DimmerRelinquish = 2097152
        DimmerStatusQuery = 2621440
        DimmerStatusReply = 3145728
        Emergency = 1572864
        NodeIDQuery = 524288
        NodeIDReply = 1048576
        PropertyQuery = 3670016
        BCRefresh = 3670016
        PropertyReply = 4194304
        ProperyWrite = 2621440
        PropertyWriteReply = 3145728
        NodeBackUpRequest = 4718592
        NodeLocate = 5767168
        LumaCanAcknowledgment = 7340032
    End Enum
    ''' <summary>
    ''' Mostly bits 16 to 18, just below the sub-command field: 65536 is bit 16, 131072 bit 17,
    ''' 262144 bit 18. Many names share one bit (ResponseExpected, LumaRejectUnrecoverable and
    ''' EmergencyDisabled are all 131072), and every zero member is just the absence of bits.
    ''' LastMemblockChecker, ChannelLevelWithFadeTime and ChannelLevelWithFadeRate use the low bits
    ''' 1 and 2 instead.
    ''' </summary>
    Friend Enum Flags
        'Recall Flags for PDO 11 = loadShed
        Memkickoff = 262144 '=0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx
        RunningApplicationCod = 262144 '=0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx
        DisableLoadShed = 131072 '= 0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx

        'Recall Flags for PDO 24&25=Emergency
        EmgergencyEnabled = 0 '=0000xxxx xxxxxxxx xxxxxxxx & 0x1FFFFF = 0 (for clarity)
        EmergencyDisabled = 131072 '0001xxxx xxxxxxxx xxxxxxxx & 0x1FFFFF = 00000000 00010000 00000000

        'Recall Flags for PDO 22&23=Dimmer Relinquish...GreenBtns
        btnpush = 393216 '= 01100000 00000000 00000000 = &H60000
        btnReleased = 131072 '=0001xxxx xxxxxxxx xxxxxxxx & 0x1FFFFF = 00000000 00010000 00000000

        'Recall Flags for Sectornet Switches
        TwentyFourHourMode = 131072 ' = 001xxxxx & YYNNNNNN= 001 00000 & 00111111 = 00100000  &H20
        ''' <summary>
        ''' TwentyFourHourMode's bit 17 plus bit 16, 131072 + 65536 = 196608, so bit 16 alone
        ''' separates the two modes.
        ''' </summary>
        TwentyFourHourModeDaylightSavings = 196608 '= 001xxxxx & YYNNNNNN = 001  10000 & 00111111 = 00110000  = &H30
        'GreenAIBoard - optimized for conversion between LumaCAN channel and logic command numbers. Logic Commands do not resume on power failures.
        LastMemblockChecker = 2 'Last Memblock = xxxx X10x xxxxxxxx xxxxxxxx & 00xx010x xxxxxxxx xxxxxxxx = last memblock = xxxx X1xx xxxxxxxx xxxxxxxx & O1xx010x xxxxxxxx xxxxxxxx
        HighestTakesPrecedence = 0
        LastTakesPrecedence = 131072
        WriteAcknowledge = 262144
        'Channel Level Flags
        ChannelLevelWithoutFade = 0 '= xxxx00xx & 00xx000000000010 = 64= &H40
        ChannelLevelWithFadeTime = 4
        ChannelLevelWithFadeRate = 6
        ChannelLoadVoltage = 131072 '= 0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx = 000100000000000000000000 = &H20000
        'None defined for Memstick   '4096 = xxxx1xxxxxxxxxxx = FadeType = 0FFF and SubCommand= &H1000                     'Memstick File Found
        None = 0  ' LumaMessageNoFlags = 0
        '***All Messages must the last 2 bits of the flags = 0
        'All messages other than acknowledgment messages must have a flag = 0 to send
        'Luma ack flags
        LumaAcknowledged = 0
        ''' <summary>
        ''' The two reject flags are bit 16 and bit 17, and LumaAcknowledged is 0, so a word with
        ''' neither bit set matches LumaAcknowledged.
        ''' </summary>
        LumaRejectMayWorkNextTime = 65536
        LumaRejectUnrecoverable = 131072
        ResponseExpected = 131072  '0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx
        'Locate Flags
        LocateDisable = 0
        LocateEnable = 262144 '0001xxxx xxxxxxxx xxxxxxxx & 0001xxxx xxxxxxxx xxxxxxxx
    End Enum
    Public Enum Modes
        NormalMode = 0
        AfterHour = 1
        ForcedOn = 2
        ForcedOff = 3
    End Enum
    ''' <summary>
    ''' both = 3 equals center Or side (1 Or 2), so each side can be tested as its own bit.
    ''' </summary>
    Enum Calibration
        center = 1
        side = 2
        both = 3
    End Enum
    ''' <summary>
    ''' The device property enums share bands: low numbers, the 100s, and 200 to 204 for
    ''' ShortAddress, Type, SubType, FirmwareVersion and CurrentReq. NetworkStatusByte 100,
    ''' DeviceStatusByte 101 and DeviceFailureCode 103 carry the same numbers here and in the
    ''' occupancy-sensor, LV sensor and switch enums.
    ''' </summary>
    Enum PhotoCellProperties
        NumberofCacheProp = 0
        FeatureByte = 1
        FCMax = 2
        CenterSide_Weighting = 52
        ShortAddress = 200
        Type = 201
        SubType = 202
        FirmwareVersion = 203
        CurrentReq = 204
        NetworkStatusByte = 100
        DeviceStatusByte = 101
        StateQueueDepth = 102
        DeviceFailureCode = 103
        LL_LightLevel = 104
        LLC_LightLevel_Center = 105
        LLS_LightLevel_Side = 106
    End Enum
    'NOTE: The bc properties are ALSO  defined in Main3.bas!!!!!!
    Public Enum BCProperties
        ''' <summary>
        ''' Implicit members count on from the last explicit one: HardRoom through Control are 2 to
        ''' 7, and Area1 through Area8 are 17 to 24.
        ''' </summary>
        MainQueryType = 1
        HardRoom
        StartingDimmerChannel
        Status
        LoadShed
        MaxSample
        Control
        NumberInputSlots = 16

        Area1 '=17
        Area2
        Area3
        Area4
        Area5
        Area6
        Area7
        Area8

        Memory_Diagnostic = 32
        UnassignedSH = 34
        Calibration = 33
        ''' <summary>
        ''' RemoveDeviceFromSubnet, declared next, counts on from this line and so is 37, not one
        ''' past Calibration.
        ''' </summary>
        GetAreaInfo = 36
        'Added for system manager use

        RemoveDeviceFromSubnet

        NumberofAttachedDevices = 48
        ComStatusSeverityLevel
        BCErrorCount
        ''' <summary>
        ''' SummaryNetworkStatusByte, ConfigurationNumber and ResetToFactoryDefaults follow as 240
        ''' to 242; above, ComStatusSeverityLevel and BCErrorCount are 49 and 50.
        ''' </summary>
        SectorState = 239
        SummaryNetworkStatusByte
        ConfigurationNumber
        ResetToFactoryDefaults
        ''' <summary>
        ''' 255, the top byte value, is also the all-selector in DeviceTag, BCStoredProperties,
        ''' BCGetProperties and BusPropertycommands.
        ''' </summary>
        GetAll = 255
    End Enum

    ''' <summary>
    ''' Pairs of names share a code (SectornetBusController and GreenMPU are 1, SectornetSwitch and
    ''' GreenDigitalSwitch are 3), so a type number alone cannot say which family is meant and
    ''' Enum.GetName returns just one. SectornetPhotocellIR through GreenDRC count on from 3 to give
    ''' 4 to 7.
    ''' </summary>
    Enum LumaCANDeviceType '_DeviceType
        OldStuff
        SectornetBusController = 1
        GreenMPU = 1
        SectornetOSC = 2
        SectornetSwitch = 3
        GreenDigitalSwitch = 3
        SectornetPhotocellIR
        SectornetBallast
        GreenAIBoard
        GreenDRC

        MiniZ = 32
        NotKnown = 255
    End Enum
    Enum GeneralQueryCommands
        ''' <summary>
        ''' 201 is the Type number in every device property enum here, such as
        ''' OccSensorProperties.Type and BallastProperties.Type.
        ''' </summary>
        DeviceType = 201
    End Enum
    ''' <summary>
    ''' Numbered 1 to 27 in declaration order, from CPStation_400 = 1 to
    ''' Dimmer_Control_Station_D4206 = 27.
    ''' </summary>
    Friend Enum OldStuff_DeviceSubType
        CPStation_400 = 1
        CPStation_404
        CPStation_408
        CPStation_804
        CPStation_808
        CPXXProd
        Button_Entry_Station_D8000
        Remote_Station_D8000
        LCD_Station_D8000
        LCD_Station_D4200
        Contact_closure_Station
        Entry_Station_D4200
        Slider_Station_D8000
        Serial_Interface_Station_RS232
        AV_Interface_Station
        Ceiling_IR_Receiver_Station_D4200
        Ceiling_IR_Receiver_Station_D8000
        NPC_Node
        Room_Combine_Station_D4200
        Scheduler_Station
        Z_Max_digital_Switch_Entry_station
        Z_Max_Control_Module
        Mecho_Shade
        Dimmer_Station_D4006
        Dimmer_Control_Station_D4104
        Dimmer_Control_Station_D4106
        Dimmer_Control_Station_D4206
    End Enum

    ''' <summary>
    ''' OneButton through OneLockKeySwitch are 10 to 14 and EightButtonGreenTouch through
    ''' GreenDigitalSwitch_3ButtonMaintain are 37 to 41; 15 to 36 have no name.
    ''' </summary>
    Enum GreenDigitalSwitch_DeviceSubType
        OneButton = 10
        TwoButton
        FourButton
        FourButtonDaylighting
        OneLockKeySwitch
        EightButtonGreenTouch = 37
        GreenDigitalSwitch_1ButtonMomentary
        GreenDigitalSwitch_1ButtonOnOnly
        GreenDigitalSwitch_1ButtonOffOnly
        GreenDigitalSwitch_3ButtonMaintain
    End Enum

    ''' <summary>
    ''' Sub-type enums each restart their own count (GreenAIBoard and MiniZ at 0, GreenMPU at 1), so
    ''' the same number appears in many of them and is read together with its device type.
    ''' </summary>
    Enum GreenAIBoard_DeviceSubType
        EightInput
        SixteenInput
    End Enum


    Enum GreenMPU_DeviceSubType
        StandAlone = 1
        Networked_8
        Networked_16
        Networked_32
        Networked_48
    End Enum

    Friend Enum MiniZ_DeviceSubType
        Two_Zone_MiniZ
        Three_Zone_MiniZ
        Dual_Room_MiniZ
    End Enum

    ''' <summary>
    ''' OCCSensorLV is 100, as Sectornet_LVSwitch is in SectornetSwitch_DeviceSubType, well above
    ''' the 0-based models.
    ''' </summary>
    Friend Enum SectornetOCCSens_DeviceSubType
        OccSensor_OSC04_IOW = 0
        OccSensor_OSC04_MOW = 1
        OCCSensorLV = 100
    End Enum


    ''' <summary>
    ''' One_Lamp_ACAN_T8 = 0 through Zero_10VBallastInterface = 10, in declaration order.
    ''' </summary>
    Friend Enum SectornetBallasts_DeviceSubType
        One_Lamp_ACAN_T8 = 0
        Two_Lamp_ACAN_T8
        One_Lamp_BCAN_T8
        Two_Lamp_BCAN_T8
        Three_Lamp_BCAN_T8
        Four_Lamp_BCAN_T8
        One_Lamp_BCAN_T5
        Two_Lamp_BCAN_T5
        One_Lamp_BCAN_T5HO
        Two_Lamp_BCAN_T5HO
        Zero_10VBallastInterface
    End Enum

    ''' <summary>
    ''' Values are positions, not button counts: Sectornet_Switch_8btn is 6 and
    ''' Sectornet_Switch_10btn is 7.
    ''' </summary>
    Friend Enum SectornetSwitch_DeviceSubType
        Sectornet_Switch_1btn = 0
        Sectornet_Switch_2btn
        Sectornet_Switch_3btn
        Sectornet_Switch_4btn
        Sectornet_Switch_5btn
        Sectornet_Switch_6btn
        Sectornet_Switch_8btn
        Sectornet_Switch_10btn
        Sectornet_LVSwitch = 100

    End Enum


    Friend Enum SectornetPhotocell_DeviceSubType
        Sectornet_Photocell = 0
  
    End Enum

    Friend Enum SectornetBusController_DeviceSubType
        SectorNet_Bus_Controller = 0

    End Enum

    ''' <summary>
    ''' This and the following one-member reply enums each name only the value 1.
    ''' </summary>
    Friend Enum OverRide_Reply
        Overriden = 1
    End Enum

    Friend Enum ChangeOfState_Reply
        StateChanged = 1

    End Enum

    ''' <summary>
    ''' A switch or contact-closure reply packs one byte: the button index in the high nibble
    ''' (button n is (n − 1) × 16), more-to-report in bit 3 (8) and pressed in bit 0 (1). Button 3
    ''' pressed with more to report is 32 Or 8 Or 1 = 41; decoding 41 gives (41 &gt;&gt; 4) + 1 = 3,
    ''' 41 And 8 = 8, 41 And 1 = 1. OccSensor_Occupied reuses bit 0, and the CC_ members repeat the
    ''' Switch_ values.
    ''' </summary>
    Friend Enum InputState_Reply
        OccSensor_Occupied = 1 'If OccSenor switch=3, if it is occ, 
        Switch_Btn_One = 0
        Switch_Btn_Two = 16
        Switch_Btn_Three = 32
        Switch_Btn_Four = 48
        Switch_Btn_Five = 64
        Switch_Btn_Six = 80
        Switch_Btn_Seven = 96
        Switch_Btn_Eight = 112
        Switch_Btn_Nine = 128
        Switch_Btn_Ten = 144
        Switch_Btn_Eleven = 160
        Switch_Btn_Twelve = 176
        Switch_Btn_Thirteen = 192
        Switch_Btn_Fourteen = 208
        Switch_Btn_Fifteen = 224
        Switch_Btn_Sixteen = 240  '240 & 0001 = 0
        Switch_MoreChangetoReport = 8
        Switch_Btn_Pressed = 1
        CC_Btn_One = 0
        CC_Btn_Two = 16
        CC_Btn_Three = 32
        CC_Btn_Four = 48
        CC_Btn_Five = 64
        CC_Btn_Six = 80
        CC_Btn_Seven = 96
        CC_Btn_Eight = 112
        CC_Btn_Nine = 128
        CC_Btn_Ten = 144
        CC_Btn_Eleven = 160
        CC_Btn_Twelve = 176
        CC_Btn_Thirteen = 192
        CC_Btn_Fourteen = 208
        CC_Btn_Fifteen = 224
        CC_Btn_Sixteen = 240  '240 & 0001 = 0
        CC_MoreChangetoReport = 8
    End Enum
    ''' <summary>
    ''' Settings 2 to 6, status 100 to 109 and identity 200 to 204 follow the same bands as
    ''' PhotoCellProperties; LightLevelThreshold 5 and the 109 time-since-occupied value recur in
    ''' LVOSCPhotoIR.
    ''' </summary>
    Enum OccSensorProperties
        NumberofCacheProp = 0
        FeatureByte = 1

        TimeDelay = 2
        PIRSensitivity = 3
        US_Sensitivity = 4
        LightLevelThreshold = 5
        fxMax = 6

        ShortAddress = 200
        Type = 201
        SubType = 202
        FirmwareVersion = 203
        CurrentReq = 204
        NetworkStatus = 100
        DeviceStatusByte = 101
        State = 102
        DeviceFailureCode = 103
        LightLevel = 104
        Control_TimeDelay = 105
        Control_LightLevel = 106
        Control_PIRSens = 107
        Control_US_Sensitivity = 108
        TimeSinceOcc = 109
    End Enum
    ''' <summary>
    ''' Reuses the occupancy-sensor numbers where names match (LightLevelThreshold 5, State 102,
    ''' TimeSinceOccupied 109) and the switch's CommunicationErrorControl 53; FCMax is 6 here but 2
    ''' in PhotoCellProperties.
    ''' </summary>
    Enum LVOSCPhotoIR
        NumberofCacheProp = 0
        FeatureByte = 1

        LightLevelThreshold = 5
        FCMax = 6


        CommunicationErrorControl = 53


        ShortAddress = 200
        Type = 201
        SubType = 202
        FirmwareVersion = 203
        CurrentReq = 204
        NetworkStatusByte = 100
        DeviceStatusByte = 101
        State = 102
        DeviceFailureCode = 103
        LifhtLevel = 104
        TimeSinceOccupied = 109
    End Enum

    ''' <summary>
    ''' SwitchFunctionN is N + 1, so functions 1 to 16 take 2 to 17; LEDStatus2_1 through
    ''' LEDSatus16_15 run 106 to 113, one number per two buttons.
    ''' </summary>
    Enum fiveBtnSwitch

        NumberofCacheProp = 0
        FeatureByte = 1

        SwitchFunction1 = 2
        SwitchFunction2 = 3
        SwitchFunction3 = 4
        SwitchFunction4 = 5
        SwitchFunction5 = 6
        SwitchFunction6 = 7
        SwitchFunction7 = 8
        SwitchFunction8 = 9
        SwitchFunction9 = 10
        SwitchFunction10 = 11
        SwitchFunction11 = 12
        SwitchFunction12 = 13
        SwitchFunction13 = 14
        SwitchFunction14 = 15
        SwitchFunction15 = 16
        SwitchFunction16 = 17

        NumberofSwitches = 50
        PressandHoldTime = 51

        CommunicationErrorControl = 53

        'Controls not used
        ShortAddress = 200
        Type = 201
        SubType = 202
        FirmwareVersion = 203
        CurrentReq = 204
        NetworkStatusByte = 100
        DeviceStatusByte = 101

        StateQueueDepth = 102
        DeviceFailureCode = 103
        LEDStates1_8 = 104
        LEDStates9_16 = 105
        LEDStatus2_1 = 106
        LEDStatus4_3 = 107
        LEDStatus6_5 = 108
        LEDStatus8_7 = 109
        LEDStatus10_9 = 110
        LEDStatus12_11 = 111
        LEDStatus14_13 = 112
        LEDSatus16_15 = 113

    End Enum

    ''' <summary>
    ''' These are Flags.btnpush and Flags.btnReleased shifted right by 16 bits, the flag bits read
    ''' as a small number.
    ''' </summary>
    Enum BtnActions
        btnPush = 6
        btnReleased = 2
    End Enum

    Enum DeviceTag
        GetAll = &HFF 'not ok
    End Enum

    ''' <summary>
    ''' Database ids sit at the top of the 16-bit range: &amp;HFFFA to &amp;HFFFE here, 65520 to
    ''' 65528 in ScheduleProperties and &amp;HFFEF for NetworkInventoryDB, all below 65535.
    ''' </summary>
    Enum ConfigurationProperties

        GroupToChannelDB = 65530
        GroupToChannelMetaDB = 65531
        SystemConfigurationDB = 65532
        SystemConfigMetaDB = 65533
        SystemDBManagement = 65534

    End Enum



    ''' <summary>
    ''' Timestamp is 0 here, as in the metadata enums and SystemDBManagementSubProps, but 1 in the
    ''' configuration enums, so it is taken from the enum that matches the database.
    ''' </summary>
    Enum GlobalConfigSubProps


        Timestamp = 0
        CRC = 200
        DirtyFlag = 201


    End Enum


    ''' <summary>
    ''' GroupDescription 1 and Configured 2 repeat the numbers of Timestamp and GroupEntries, so
    ''' these names share values within one enum.
    ''' </summary>
    Enum GroupToChannelMetaSubProps
        Timestamp = 1
        GroupEntries = 2
        NumberOfGroups = 3
        GroupDescription = 1
        Configured = 2
    End Enum

    ''' <summary>
    ''' The per-group entries jump to 100 and 101, clear of the 1 to 3 used by Timestamp,
    ''' GroupEntries and NumberOfGroups.
    ''' </summary>
    Enum GroupToChannelSubProps
        Timestamp = 1
        GroupEntries = 2
        NumberOfGroups = 3

        GroupSchedule = 100
        Configured = 101
    End Enum




    ''' <summary>
    ''' DeviceDescription through Configured are 2 to 5; after the explicit 7 the alphabetical names
    ''' count 8 to 25, so inserting a name in that run renumbers every later one. BinaryPCZoneInfo
    ''' 36 and AnalogPCZoneInfo 63 match PhotocellSetPointHandling and AnalogPhotocellConfiguration
    ''' in SystemConfigDBSubProps, and the values under them (8; 6 to 8) repeat numbers used above.
    ''' </summary>
    Enum SystemConfigMetaDBSubProps
        Timestamp = 1
        DeviceDescription
        UserDefinedId
        SwitchButtonNumber
        Configured
        ' 6 is the occupancy sensor curve family (GSBackend.Constants).
        AdjustmentState = 7
        DRCSmartPackCount
        FlashProgramCount
        Instructions
        IsActive
        Label
        LogId
        META_DIAG_CT2
        META_DIAG_LOCKSTATUS
        Name
        Override3ByteValue
        Recordspecificity
        RelayPanelDescription
        RelayPanelHasTimeMaster
        UnicodeString
        UnicodeValidFields
        UserDefinedDeviceNumber
        metaDBSCProp_Description
        metaDBSCProp_UserConfigured

        BinaryPCZoneInfo = 36
        BinaryPCZoneDescription = 8


        AnalogPCZoneInfo = 63
        AnalogPCZoneDesignLightLevel = 6
        AnalogPCZoneDaylightRatio
        AnalogPCZoneDescription
    End Enum

    ''' <summary>
    ''' One enum holds several levels: top-level sub-properties interleaved with child values that
    ''' restart at 1, so Timestamp, SystemWideBlinkWarnSystem, SunRise and DRBinaryEnabled are all
    ''' 1. An unnumbered member is the previous one plus one, so SystemWideBlinkTime is 2 after
    ''' SystemWideUseBlinkWarnSystem = 1.
    ''' </summary>
    Enum SystemConfigDBSubProps
        SystemWideBlinkWarnSystem = 1

        SystemWideUseBlinkWarnSystem = 1  'Binary
        SystemWideBlinkTime  'Oneu8
        SystemWideBWDelay  'U16
        SystemWideBWOverride   'U16

        SystemWideEmergencyOperation = 2

        AstronomicalTime = 3
        SunRise = 1
        SunSet = 2
        Latitude = 3
        SRSSDate = 4   'Year, month, day
        CurrentCalculatedSunrise
        CurrentCalculatedSunset

        ConfigUpdaterInProcess = 4
        DemandResponse = 5

        DRBinaryEnabled = 1
        DRAnalogEnabled = 2

        DRBinaryList = 3
        DRAnalogList = 4
        DRPhotoTargetList = 5


        ''' <summary>
        ''' &amp;H46 is 70, so the relay demand-response entries are 70 to 73, and &amp;H4B below is
        ''' 75.
        ''' </summary>
        DRRelayBinaryEnabled = &H46
        DRRelayAnalogEnabled
        DRRelayBinaryList
        DRRelayAnalogList

        DRPhotocellClosedLoopConfig = &H4B
        DRPhotocellClosedLoopTargetList = 1
        DRPhotocellClosedLoopLocalFlag


        Timestamp = 1
        FundamentalType
        SubType
        Configured
        DeviceFirmwareVersion


        GroupIsActiveControl = 10
        ChannelList = 11
        Group = 12

        ChannelNumberForRelay = 19

        JoinedDeviceIsActive = 20
        JoinedDeviceList = 21

        CurrentDeviceSchedules = 30
        OnDelayTime   'U16
        OffDelayTime  'U16
        BlinkWarnOverride   'Binary
        FadeRate   '0xb0 ' unsigned 8 bit number

        BinaryThreshold = 35

        PhotocellSetPointHandling = 36

        PCThresholdPairRising = 1  'P8
        PCThresholdPairFalling = 2  'P8
        PCThresholdPairGroupChannelControl = 3 ' Binary
        PCThresholdPairChannelList = 4
        PCThresholdPairGroupNumber = 5
        PCThresholdPairConfigured = 6


        RelayUseLocalSettings = 45

        ''' <summary>
        ''' RelayBWBlinkTime is set to the 51 counting would give anyway; RelayBWDelayTime through
        ''' RelaySequencingDelay then run 52 to 57, and RelayClearMeteringData jumps to 80.
        ''' </summary>
        RelayBWOperationState = 50    ' Enum8
        RelayBWBlinkTime = 51        ' Oneu8
        RelayBWDelayTime        ' U16
        RelayBWOverrideTime        ' U16

        RelayPFOperation        ' Enum8
        RelayEmergencyOperation        ' Enum8
        RelaySentrySwitchOperation        ' Enum8

        RelaySequencingDelay        ' 0xE0, Twooctets, signed Relative Time, Resolution = ? ms, Range = 0 to 60 seconds
        RelayClearMeteringData = 80        ' Binary

        AnalogChannelInformation = 60

        ''' <summary>
        ''' Restarts at 1 after AnalogChannelInformation = 60: DimmingChannelList is 2, DimmingGroup
        ''' 3.
        ''' </summary>
        DimmingGroupIsActiveControl = 1        ' Binary
        DimmingChannelList        ' 0x81,12 P1, signed 16 bit number,  0 to 11879 ,0 to 65535 - 65536
        DimmingGroup      ' 0xB1 , P1, unsigned 8 bit number,  0 to 255

        SwitchOverrideTime = 61   'T16

        PhotocellOperatingMode = 62    ' Enum8

        AnalogPhotocellConfiguration = 63


        ConfiguredOnLevel = 64
        PartialOnOffLevels = 65
        PartialOnLevel = 1
        PartialOffLevel = 2  'set off to ConfiguredOnLevel minus 2

        ''' <summary>
        ''' DaylightHarvestingMode through OpenLoopZoneConfiguration count 1 to 5,
        ''' ZoneGroupChannelControl through ZoneConfigured 1 to 6, and AvoidFlashMode is also given
        ''' 6.
        ''' </summary>
        LoadShedStrategyNumber = 74
        DaylightHarvestingMode = 1        ' Enum8
        DaylightHarvestingSpeed        ' 0xB0,    Unsigned 8 bit
        GuardBandSize        ' P8
        ClosedLoopTargetLevel        ' P8
        OpenLoopZoneConfiguration = 5
        ZoneGroupChannelControl = 1
        ZoneChannelList
        ZoneGroupNumber
        ZoneGainNumerator
        ZoneGainDenominator
        ZoneConfigured

        AvoidFlashMode = 6

        Node_PermanentTimeMaster = 90
        ''' <summary>
        ''' Node_DefaultSchedule through Node_Configured count on from 101 to 106.
        ''' </summary>
        Node_DefaultBehavior = 101        '0xE1 Unsigned 8 bit enum If AcceptsBehaviors is False (0): Revert To Factory Default, If AcceptsBehaviors is True (1): (Reserved)
        Node_DefaultSchedule        ' &hB1 'Accepts Unsigned 8 bit number
        Node_DefaultSystemPropertyValue        '&hB1 ' Accepts Unsigned 8 bit number
        Node_DefaultRelaySequecingDelay        '&hE0 ' 0.1 sec
        Node_StartingRelayChannelNumber        '&h49 ' Unsigned 16-bit number
        Node_Configured        ' &hB1 'Accepts Unsigned 8 bit number


        ''' <summary>
        ''' IPAssignmentMode through EthernetOperatingMode are 1 to 7, and the BACnet children below
        ''' restart at 1 likewise.
        ''' </summary>
        EthernetNetworking = 110

        IPAssignmentMode = 1        ' Enumerated 8
        IPAddress        ' IPv4 Address
        IPMask        ' IPv4 Address
        IPGateway        ' IPv4 Address
        DNSServerAddress        ' IPv4 Address
        AlternateDNSServerAddress        ' IPv4 Address
        EthernetOperatingMode        ' Enumerated 8


        BACnetNetworkConfiguration = 111

        BACnetBMSPort = 1        ' Unsigned 16 bit number
        BACnetPrivateTransferPort        ' Unsigned 16 bit number

        BACnetDeviceConfiguration = 112

        BACnetDeviceID = 1        ' Unsigned 32 bit number
        BACnetDeviceName        ' Octet String
        BACnetDeviceDescription        ' Octet String
        BACnetDeviceLocation        ' Octet String

        ' Further top-level sub-properties, numbered on from BACnetDeviceConfiguration.
        AreaSchedules = 113
        BACnetDevice
        BACnetMode
        BACnetServerDevicePortNumbers
        BACnetServerIdentification
        CAN_DATE_TIME
        ClosedLoopTimeOutDelay
        CommandStatus
        ConfigureDone
        DEVICEDRCBDOUTPUT
        DEVICETIMEMASTERPRIMARY
        DEVICETYPE
        DOC_DEMAND_RESPONSE_BITMAP
        DOC_DEMAND_RESPONSE_ENABLED
        DOC_DEVICEENABLED
        DOC_DEVICENUMBER
        DOC_DEVICE_BLOCK
        DOC_DIAG_OPTIONS
        DOC_DIAG_RESETREASON
        DOC_DIAG_TIMESTAMP
        DOC_PORTGROUPS
        DOC_PORTMATRIX_FIELD_CONFIG
        DOC_PORTMAXLEVEL
        DOC_PORT_DIMMING_MIN_LEVEL
        DOC_TIMER_BLINKDELAYTICKS
        DOC_TIMER_BLINKTIME
        DOC_TIMER_BLINKWARNENABLED
        DOC_TIMER_BLINKWARNTICKS
        DevicePreferedHost
        EmbeddedDeviceType
        EnableDisable
        EthernetSettings
        InitialSwitchButtonLevel
        InputTypeConfig
        IsTimeMaster
        LoopRate
        NODECHANGEDFLAG
        NODESTARTINGPORT
        PORTNODECHANNEL
        PhotocellDetails
        PhotocellEnable
        PhotocellTriggerPointOffDelay
        PhotocellTriggerPointOnDelay
        PhotocellTriggerPointZoneSingle
        PhyDevType
        RELAY_CONFIG
        RPIsPermanentTimeMaster
        RealTimeClockBcast
        RelayPulseAppMode
        RelayPulseBlockRelayBlinkWarnDelay
        RelayPulseBlockRelayBlinkWarnEnabled
        RelayPulseBlockRelayBlinkWarnOverride
        RelayPulseBlockRelayBlinkWarnTime
        RelayPulseEmergencyValue
        RelayPulseUseLoadSheddingDimming
        RelayPulseUseLoadSheddingNonDimming
        RelayPulseUseLoadSheddingStrategiesDimming
        RelayPulseUseLoadSheddingStrategiesNonDimming
        Reserved0
        ResetLatch
        ScheduleAssignmentBitMask
        SoftwareRev
        SwitchButtonSchedules
        SystemConfigAppSubType
        SystemConfigAppType
        Timer
        UseLocalBlinkWarnBlockTech

    End Enum

    ''' <summary>
    ''' Timestamp through OperationalDaylightSavingsTime are 0 to 4; DSTEnabled to DSTEndHour
    ''' restart at 1 and reach 9, and Is24HourCLockUsed = 5 resumes the outer count so SelectedCity
    ''' through TimeMaster are 6 to 12.
    ''' </summary>
    Enum SystemDBManagementSubProps
        Timestamp

        DBGuid
        SystemName
        StandardTimezoneOffset
        OperationalDaylightSavingsTime

        DSTEnabled = 1
        DSTStartMonth
        DSTStartWeek
        DSTStartDayOfWeek
        DSTStartHour
        DSTEndMonth
        DSTEndWeek
        DSTEndDayOfWeek
        DSTEndHour

        Is24HourCLockUsed = 5
        SelectedCity
        TimezoneDescription
        EnableSIAMessaging
        HandleTimeZone
        SrcMAC
        StaticPressureObjectAdapterID
        TimeMaster
        ' The project's id and name under the other names the callers give them.
        ProjectID = DBGuid
        SYS_DB_MGMT_UUID = DBGuid
        ProjectName = SystemName
        BuildingName = SystemName
    End Enum

    ''' <summary>
    ''' A relay's application type; the numbers are those of ConfigResources.RelayTypeNN.
    ''' </summary>
    Enum RelayType
        ''' <summary>
        ''' Implicit members run 0 to 30; the explicit 31 and 33 equal what counting gives, so
        ''' adding a member above them pushes the implicit ones onto those numbers. 35 is skipped,
        ''' LIGHT_SHED_CONTROL is 36 and NONE is 255.
        ''' </summary>
        RELAY_NOT_IMPLEMENTED = 0
        RELAY_DISABLED
        OCCUPANCY_SENSOR_DRIVER
        OPEN_LOOP_DAYLIGHTING_DRIVER
        CLOSED_LOOP_DAYLIGHTING_DRIVER
        WALL_SWITCH_DIM_LOW_DRIVER_0
        WALL_SWITCH_DIM_LOW_DRIVER_1_LOCK
        WALL_SWITCH_DIM_LOW_DRIVER_1_UNLOCK
        WALL_SWITCH_DIM_LOW_DRIVER_2_LOCK
        WALL_SWITCH_DIM_LOW_DRIVER_2_UNLOCK
        WALL_SWITCH_DIM_LOW_DRIVER_3_LOCK
        WALL_SWITCH_DIM_LOW_DRIVER_3_UNLOCK
        TRIGGER_POINT_DAYLIGHTING_DRIVER
        CATEGORY_A_DIM_LOW_DRIVER_LOCK
        CATEGORY_A_DIM_LOW_DRIVER_UNLOCK
        CATEGORY_B_DIM_LOW_DRIVER_LOCK
        CATEGORY_B_DIM_LOW_DRIVER_UNLOCK
        CATEGORY_C_DIM_LOW_DRIVER_LOCK
        CATEGORY_C_DIM_LOW_DRIVER_UNLOCK
        CATEGORY_D_DIM_LOW_DRIVER_LOCK
        CATEGORY_D_DIM_LOW_DRIVER_UNLOCK
        CATEGORY_E_DIM_LOW_DRIVER_LOCK
        CATEGORY_E_DIM_LOW_DRIVER_UNLOCK
        LIGHT_SHED_DRIVER_LOCKOUT
        LIGHT_SHED_DRIVER_NON_LOCKOUT
        CATEGORY_C_CONTROL
        CATEGORY_D_CONTROL
        CATEGORY_E_CONTROL
        VACANCY_SENSOR_CONTROL
        OPEN_LOOP_DAYLIGHTING_CONTROL
        CLOSED_LOOP_DAYLIGHTING_CONTROL
        CATEGORY_A_CONTROL = 31
        WALL_SWITCH_DIM_LOW_CONTROL
        CATEGORY_B_CONTROL = 33
        TRIGGER_POINT_DAYLIGHTING_CONTROL
        LIGHT_SHED_CONTROL = 36
        NONE = 255
    End Enum

    ''' <summary>
    ''' 65522 and 65527 have no name here, and 65519 belongs to NetworkInventoryProperties.
    ''' </summary>
    Enum ScheduleProperties
        SchedulingConfigDB = 65520
        SchedulingMetadataDB = 65521
        AreaConfigMetaDB = 65523
        CalendarConfigDB = 65524
        CalendarConfigMetadataDB = 65525
        AgendaConfigDB = 65526
        TransitionConfigDB = 65528
    End Enum

    ''' <summary>
    ''' As Byte keeps every member within 0 to 255; a larger value does not compile. Three levels
    ''' share the numbers: EffectiveDateStart and Stop restart at 1, as do NumExceptionCalendars and
    ''' ExceptionCalendarEntriesInner, and ExceptionCalendarId and AgendaId below those; weekday
    ''' agenda ids are 3 (Mon) to 9 (Sun).
    ''' </summary>
    Enum ScheduleSubProps As Byte
        Timestamp = 1
        EffectiveDates = 2
        EffectiveDateStart = 1
        EffectiveDateStop = 2
        MonAgendaId = 3
        TueAgendaId
        WedAgendaId
        ThuAgendaId
        FriAgendaId
        SatAgendaId
        SunAgendaId
        ExceptionCalendarEntriesOuter = 10
        NumExceptionCalendars = 1
        ExceptionCalendarEntriesInner = 2
        ExceptionCalendarId = 1
        ExceptionCalendarAgendaId = 2
        Configured = 11
    End Enum

    Enum ScheduleMetadataSubProps
        Timestamp = 0
        ScheduleDescription
        Configured
    End Enum

    ''' <summary>
    ''' DeviceSubnet restarts at 1, and Channels through IsLoadShedArea count on from DeviceType = 4
    ''' to give 5 through 8.
    ''' </summary>
    Enum AreaConfigSubProps
        Timestamp = 1
        AreaDescription
        ScheduleInformation
        Devices
        DeviceSubnet = 1
        DeviceNodeId
        DevicePort
        DeviceType
        Channels
        Groups
        Configured
        IsLoadShedArea
    End Enum

    ''' <summary>
    ''' DateRangeStart through DateTypeSpecificInformation restart at 1 and reach 4, the same number
    ''' Configured is given.
    ''' </summary>
    Enum CalendarConfigSubProps
        Timestamp = 1
        NumDateEntries
        DateEntries
        DateRangeStart = 1
        DateRangeStop
        DateRepresentationType
        DateTypeSpecificInformation
        Configured = 4
    End Enum

    Enum DateRepresentationTypes
        Absolute = 0
        Relative
        Special
    End Enum

    Enum CalendarConfigMetadataSubProps
        Timestamp = 0
        CalendarDescription
        Configured
    End Enum

    Enum AgendaConfigSubProps
        Timestamp = 1
        TransitionEntryInfo
        Configured
    End Enum

    Enum TransitionConfigSubProps
        TimeOfTransition = 1
        NewBehavior
        TimeOverrideInformation
        TransitionType
        Configured
    End Enum

    ''' <summary>
    ''' Values fit one nibble, 0 to 15: 14 is the lowest named priority and the top value 15 selects
    ''' the default.
    ''' </summary>
    Enum FadePriority
        Highest = 0
        GreenHighestNonEmergency = 3
        Lowest = 14
        UseDefault = 15
    End Enum

    ''' <summary>
    ''' QuerryAllBallasts uses &amp;HFF, the same all-value as the GetAll members.
    ''' </summary>
    Friend Enum BusPropertycommands
        Test = 0
        QuerryAllBallasts = &HFF
    End Enum

    ''' <summary>
    ''' Codes 0 to 9 each name one kind, and 255 stands apart for gear supporting more than one.
    ''' </summary>
    Friend Enum DeviceType_Reply
        FluorescentLamps = 0 'FluorescentLampsConversionfromDigitalintoAC/DCvoltage
        SelfContainedEmergencyLightime = 1
        DischargeLamps = 2
        LowVoltageHalogenLamps = 3
        SupplyVoltageControllerForInCANdescentLamps = 4
        ConversionFromDigitalIntoDCVoltage = 5
        LEDModules = 6
        SwitchingFunction = 7
        ColorControl = 8
        Sequencer = 9
        GearSupportsMoreThanOneDeviceType = 255
    End Enum
    Friend Enum Status_Reply
        ControlEquipmentError = 1 'general  failure
        LampFailure = 2
        DimmerPowerOn = 3
        QueryLimitError = 4
        FadeIsRunning = 5
        DoResetState = 6
        MissingShortAddress = 7
        PowerFailure = 8
    End Enum

    Friend Enum ControlEquipment_Reply
        CANCommunicate = 1
    End Enum
    Friend Enum LampFailure_Reply
        LampProblem = 1
        LampFlickering = 2
        LampatEndofLife = 3
        LampRemoval = 4
        LowInputLineDetection = 5
        OverVoltageFailure = 6
        BallastFailure = 7
    End Enum
    Friend Enum LampPowerOn_Reply
        ImInOperation = 1
    End Enum
    Friend Enum LimitError_Reply
        LimitError = 1
    End Enum
    Friend Enum ResetState_Reply
        StateReset = 1
    End Enum
    Friend Enum MissingShortAddress_reply
        MissingShortAddress = 1
    End Enum
    Friend Enum PowerFailure
        PowerFailure = 1
    End Enum
    Friend Enum VersionNumber_Reply
        VersionNumber_Sectornet = 1
    End Enum
    ''' <summary>
    ''' LAHigh, LAMid, LALow and ShortAddress are 1 to 4; sectornetGroup starts a block at &amp;H80
    ''' = 128 that counts to LCGroupD = 135, and Daylight_Switching_Order follows BlinkWarnEnabled
    ''' as 141. Getall and Disable are both &amp;HFF, so 255 alone cannot say which was meant.
    ''' </summary>
    Enum BCStoredProperties
        None = 0
        LAHigh = 1
        LAMid = 2
        LALow = 3
        ShortAddress = 4
        sectornetGroup = &H80
        Compensation
        LoadShed
        LumaCan_Channel
        LCGroupA
        LCGroupB
        LCGroupC
        LCGroupD

        BlinkWarnEnabled = 140
        Daylight_Switching_Order


        Getall = &HFF
        Disable = &HFF
    End Enum

    ''' <summary>
    ''' Zones are 1 to 6, SoftRoomNumber through TestMode run from &amp;H10 = 16 to 24,
    ''' AddInputDevice through GetAreaInputDevices 32 to 36, and Getall is 255.
    ''' </summary>
    Enum BCGetProperties
        None = 0
        Zone1
        Zone2
        Zone3
        Zone4
        Zone5
        Zone6
        SoftRoomNumber = &H10
        TargetFC
        ResponseTime
        DeadBand
        AutoOnAutoOff
        BlinkToOffTime
        OverrideTime
        FeedbackMode
        TestMode
        AddInputDevice = 32
        RemoveInputDevice
        AreaMode
        DLOverrideTime
        GetAreaInputDevices
        Getall = &HFF
    End Enum

    Enum BCGetPropertiesForControl
        'GREEN Ai:  Area commands need sequence number, 
        ' Property value is green ai input (1-16), and flag High nibble = channel and lower nibble = direction DCON,DCOF
        Step1_AND4_ResetKWH = 1
        Step2_StartSequence_GetTimeStamp
        Step3_GetData
        Step3_Resendrequest
        Stepa1_ResendState
    End Enum
    ''' <summary>
    ''' Area1 here is 0 and Area8 is 7, unlike BCProperties where Area1 is 17, so the two sets of
    ''' area numbers are not interchangeable.
    ''' </summary>
    Enum BCGetSubPropertiesForControl
        'these are only relevant to Ai commands other than Ch SW.  CH SW commands use the PDO  21 message to set the channel
        Area1
        Area2
        Area3
        Area4
        Area5
        Area6
        Area7
        Area8

    End Enum

    ''' <summary>
    ''' Query codes are byte values: Status = &amp;H90 = 144 and the following names count to
    ''' OutputState = 168; SceneLevel is &amp;HB0 = 176, and Groups0_7 through Group24_31 run from
    ''' &amp;HC0 = 192 to 200.
    ''' </summary>
    Enum SectornetQueryCommands

        Status = &H90
        ControlEquipment
        LampFailure
        LampPowerOn
        LimitError
        ResetState
        MissingShortAddress
        VersionNumber
        ContentDTR
        DeviceType
        PhysicalminimumLevel
        PowerFailure
        ContentDTR1
        ContentDTR2
        ChangeOfState
        DuplicateSNID
        ActualLevel
        MaxLevel
        MINLevel
        PowerOnLevel
        SystemFailureLevel
        FadeTimeFadeRate
        Override
        InputState
        OutputState
        SceneLevel = &HB0
        Groups0_7 = &HC0
        Groups8_15
        RandomAddress_H
        RandomAddress_M
        RandomAddress_L
        ReadMemoryLocation
        Properties
        Groups16_23
        Group24_31
    End Enum


    ''' <summary>
    ''' After LongAddressL = 52 the implicit members run Groups0_7A = 53 to LampWattage = 67.
    ''' DeviceFailureCode is 104 here, not 103 as in the sensor enums, because CommandedLevelA and B
    ''' take 102 and 103; status counts on to AnalogInputLevel = 113, and SearchAddress1 = 114
    ''' restates that count. DirectArchCommand, &amp;H2BB = 699, is the only member above 255.
    ''' </summary>
    Enum BallastProperties
        NumberofCacheProp = 0
        FeatureByte = 1

        MinimumLevelA = 2
        MinimumLevelB = 3
        MaximumLevelA = 4
        MaximumLevelB = 5
        EmergencyStateAB = 6
        PowerOnLevelAB = 7
        LoadShed1LevelAB = 8
        LoadShed2LevelAB = 9
        LoadShed3LevelAB = 10
        FireLevelAB = 11

        PDODurationTime = 12
        PowerOnRestor = 15 'can be disabled

        LongAddressH = 50
        LongAddressM = 51
        LongAddressL = 52
        Groups0_7A
        Groups8_15A
        Groups16_23A
        Groups24_31A

        Groups0_7B
        Groups8_15B
        Groups16_23B
        Groups24_31B

        LampHrsA
        LampHrsB
        Burn_In_HrsRemaining

        StandbyLineCurrent_120
        StandbyLineCurrent_277

        BWBlinkTime
        LampWattage

        ShortAddress = 200
        Type
        Subtype
        Firmware_Version
        CurrentRequiredfromBus


        NetworkStatusByte = 100
        DeviceStatusByte
        CommandedLevelA
        CommandedLevelB
        DeviceFailureCode
        FadetimeA
        FadetimeB
        FaderateA
        FaderateB
        PDOFadeRateA
        PDOFadeRateB
        PDOLevelA
        PDOLevelB
        AnalogInputLevel
        SearchAddress1 = 114
        SearchAddress2
        SearchAddress3
        DirectArchCommand = &H2BB
    End Enum
    ''' <summary>
    ''' Categories are 0 to 7 in declaration order, and each error-code enum below restarts at 0, so
    ''' a bare code such as 0 names a different error in each and is read with its category.
    ''' </summary>
    Enum BCErrorCategory
        hardware = 0
        system
        bussController
        device
        SectorNet
        LumaCAN 'Do I need this???
        ASSERT
        Configuration
    End Enum
    Enum BCErrorCodes
        Error_Executing_LoadShed = 0
        Error_Executing_Fire
        Undefined_Switch_Event
        Area_Received_An_Unkown_Context_Switch_Command
        Device_Table_Corruption
        Duplicate_BC_Address_Detected
    End Enum
    ' 
    'errors coming for the pic timers.  Duplicate are "reached a state that should not happen errors.  Sometimes it checks the
    'same thing an extra time as a calculation check.  These are preceeded by errors that could result in the state.  For example
    'it is an error if two nodes have the same address, but if you go to load a long address into the device talbe

    Enum BCHardwareErrorCodes
        EEPROM_Error = 0
        RTC_Error
        STAM_Error
        SFLASH_Error
    End Enum


    Enum BCSystemErrorCodes
        Could_Not_Allocate_A_MSG_Block_In_Pool = 0
        Could_Not_Create_Or_Start_A_Task
        Could_Not_Create_Or_Start_A_Timer
        Watchdog_Triggered
        MailBox_Full
        Could_Not_Create_Queue
        Illegal_Queue_Access
    End Enum
    Enum BCDeviceErrorCodes
        PhotoCell_Calibration_Error = 0
        Device_Failure
        Device_Offline
        Device_Online
        Read_Error
        Write_Verify_Error
    End Enum

    'Errors Detected By the Mini Sectornet Bus
    Enum BCSectornetErrorCodes
        DTR_Does_Not_Match = 0
        DTR1_Does_Not_Match
    End Enum


    Enum BCLumaCANErrors
        LC_HW_Error_Count_Changed = 0
        LC_Over_Error_Count_Changed
        Unkown_Unconfirmed_Command
        Illegal_Outgoing_Msg_type
    End Enum
    Enum BCAssertErrors
        Actual_Assert_String_Line_Number_FileName = 0
        Int_Actual_Assert_String_Line_Number_FileName
    End Enum
    Enum BCConfigurationErrors
        BC_Address_Set_Above_254 = 0
        Error_Adding_Device_To_Device_Table
        Attempted_To_Store_A_Redundant_Long_Address_Into_Sorting_table
        Duplicate_Short_Address_Detected
        LAddr_Found_With_Assigned_SAddr
        No_LAddr_Found_After_Positive_Missing_SAddr_Query
        LAddr_FF_FF_FF_Found
        Could_Not_Reset_To_Factory_Defaults
    End Enum
#End Region
#Region "Class ChannelLevel"
    ''' <summary>
    ''' Holds one channel number and one level as plain Integers; neither setter checks a range, so
    ''' any value is kept, and both read 0 until set.
    ''' </summary>
    Public Class ChannelLevel
        Private channelVal As Integer
        Private levelVal As Integer

        Public Property Channel() As Integer


            Get
                Return channelVal
            End Get

            Set(ByVal Value As Integer)

                channelVal = Value
            End Set

        End Property
        Public Property Level() As Integer


            Get
                Return levelVal
            End Get

            Set(ByVal Value As Integer)

                levelVal = Value
            End Set

        End Property
    End Class
#End Region
#Region "LumaCan GlobalEnumerations"

    ''' <summary>
    ''' &amp;HFFEF = 65519 is the database id, one below ScheduleProperties.SchedulingConfigDB;
    ''' Timestamp through Configured count 1 to 5 from the explicit 1.
    ''' </summary>
    Enum NetworkInventoryProperties

        NetworkInventoryDB = &HFFEF

        Timestamp = 1

        FundamentalType
        SubType
        FirmwareVersion

        Configured

    End Enum


#End Region
#Region "LumaCan Priority Documentation"

    ' a) Dimmer -PDOs 0-13  High priority
    ' 00000000b-00001101b
    '
    ' b) Module  statu reliable- Property Value Remain Unchanged (LED Status 0-15)
    ' 00100000b, 00100001b, 00100010b, 00100011b
    '
    ' unreliable- Property Value Remain Unchanged (Read Only Memory Location)
    ' 00100010b, 00100101b, 00100100b, 00100101b, 00100110b
    '
    ' c) Module  status-All other status messages
    ' 00100000b-00101101b

    ' 00000000b-00001101b
#End Region

End Class
