using System;
using System.Collections.Generic;
using System.Runtime.InteropServices; // StructLayout

    // Data structure to be shared in API.
    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    public struct LumaCAN_API_SystemDateResponse_ParamTypes_tag
    {
        //        Bit Vector 1
        //        Bit:0 - Daylight savings active
        //        1 - Daylight savings type
        //        2-3 - Day of week
        //        4-7 - Spare
        //        Byte March
        //        1	Message Number	0-255	Message Number

        //        2	Bit Vector 1	Bit Vectored Value	Standard 


        //        3	Year	48-99	Latest 2 digits of the year – 1900
        //        4	Month	1-12	
        //        5	Date	1-31	
        //        6	Day of the Week	0-7	0 – Unknown, 1 – Mon, 2 – Tue, 3 – Wed, 4 – Thu, 5 – Fri, 6 – Sat, 7 – Sun
        //        7	Daylight Savings Active	0/1	0 – Dst Inactive, 1 - Dst Active
        //        8	Daylight Savings Type	0/1	0 – Dst Default, 1 – Other Dst
        public byte messageNum;
        /// <summary>
        /// Holds packed flags; each setter replaces only its own bits.
        /// </summary>
        public byte bitvector1;
        public byte year;
        public byte month;
        public byte date;
        public byte wDayOftheWeek;
        public byte wDaylightSavingsActive;
        public byte wDaylightSavingsType;



        // Access to bit-vector
        public uint daylightSavingsActive { get { return wDaylightSavingsActive; } set { bitvector1 = (byte)((bitvector1 & 254u) | (value & 1)); wDaylightSavingsActive = (byte)(value); } }
        public uint daylightSavingsType { get { return wDaylightSavingsType; } set { bitvector1 = (byte)((bitvector1 & 253u) | ((value & 1) * 2)); wDaylightSavingsType = (byte)(value); } }
        /// <summary>
        /// Multiplies by 16, so the day lands in bits 4-7, not the bits 2-3 listed above; Sunday
        /// (7) adds 0x70. The getter reads the separate byte, not bitvector1.
        /// </summary>
        public uint dayOftheWeek { get { return wDayOftheWeek; } set { bitvector1 = (byte)((bitvector1 & 15u) | ((value * 16) & 240u)); wDayOftheWeek = (byte)(value); } }
        /// <summary>
        /// Reads and writes bit 7 only; the cast to byte drops anything above bit 0 of value once
        /// shifted, so value 2 writes 0.
        /// </summary>
        public uint reservedFlags { get { return (uint)((uint)(bitvector1 & 128)) / 128; } set { bitvector1 = (byte)((value * 128) | (bitvector1 & 127u)); } }



    }


    // Data structure to be shared in API.
    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    public struct LumaCAN_API_SystemBehaviorPublish_ParamTypes_tag
    {
        //        Advanced Time Included Bit:0, Time Switch Included Bit 1, Occupancy Sensor Included Bit 2, Photocell Sensor Included Bit 3, Blink Warn Override Included Bit 5, Blink Warn Blink Included Bit 6
        //        Byte March
        //        1	Bit Vector 1	Bit Vectored Value	Standard II
        //        2	Prepare For Transition	 0 - 1	Indicates that the next System Behavior Publish will indicate the devices should prepare their outputs for a change in state within the next 500 milliseconds.
        //        3	Schedule Number	0-255	Specified behavior schedule to use
        //        4	Behaviour Number	0-255	Specified sub-component behavior to use
        //        5	Optional Advanced Time Hour	0-23	Only valid if Advanced_Time_Included = 1
        //        6	Optional Advanced Time Minute	0-60	Only valid if Advanced_Time_Included = 1
        //        7	Time Switch Delay Modifier	0/1	Delay phase timer setting from Time Switch Sensor
        //        8	OCC Sensor Delay Modifier	0/1	Delay phase timer setting from Occupancy Sensor
        //        9	Photocell Delay Modifier	0/1	Delay phase timer setting from Photocell Sensor
        //        9	Blinkwarn Override Time Modifier	0/1	Time used to blink warn Blinkwarn Override Time
        //        10	Blinkwarn Blink Delay Time Modifier	0/1	Time to delay before blinking Blinkwarn Off
        public byte bitvector1;
        /// <summary>
        /// Field order is the wire and native order, so reordering or inserting fields changes what
        /// the driver reads.
        /// </summary>
        public byte scheduleNumber;
        public byte behaviourNumber;
        public byte optionalAdvancedTimeHour;
        public byte optionalAdvancedTimeMinute;
        public byte timedSwitchDelayModifier;
        public byte occSensorDelayModifier;
        public byte photocellDelayModifier;
        public byte blinkwarnOverrideTimeModifier;
        public byte blinkwarnBlinkDelayTimeModifier;



        public uint prepareForTransition { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        /// <summary>
        /// value must be 0 or 1; a larger value spills into higher flags, e.g. 2*2 sets bit 2
        /// (timeSwitchDelayIncluded) as well.
        /// </summary>
        public uint advancedTimeIncluded { get { return (uint)(bitvector1 & 2) / 2; } set { bitvector1 = (byte)(value * 2 | (bitvector1 & 253u)); } }
        public uint timeSwitchDelayIncluded { get { return (uint)(bitvector1 & 4) / 4; } set { bitvector1 = (byte)(value * 4 | (bitvector1 & 251u)); } }
        public uint occSensorDelayIncluded { get { return (uint)(bitvector1 & 8) / 8; } set { bitvector1 = (byte)(value * 8 | (bitvector1 & 247u)); } }
        public uint photocellDelayIncluded { get { return (uint)(bitvector1 & 16) / 16; } set { bitvector1 = (byte)(value * 16 | (bitvector1 & 239u)); } }
        /// <summary>
        /// Bit 5 here; the layout comment above lists bit 4 as unused, which matters when matching
        /// bits to the native side.
        /// </summary>
        public uint blinkwarnOverrideTimeIncluded { get { return (uint)(bitvector1 & 32) / 32; } set { bitvector1 = (byte)(value * 32 | (bitvector1 & 223u)); } }
        /// <summary>
        /// Bit 6 is the highest flag in use; bit 7 has no accessor.
        /// </summary>
        public uint blinkwarnBlinkDelayTimeIncluded { get { return (uint)(bitvector1 & 64) / 64; } set { bitvector1 = (byte)(value * 64 | (bitvector1 & 191u)); } }

    }

    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupFadeType_tag  // type for fade
    {
        // Bit 0: Is Relative Level
        //Set to 1 if dimming level is relative, otherwise it signifies a absolute dimming level
        // Bit 1: Is Fade Rate
        //Set to 1 if fade time is a fade rate, otherwise it signifies a fade duration
        //Bit 2: Waits For Go
        //Set to 1 if dimming should be delayed until go command is received, otherwise immediate dimming.
        // Bit 3: Is Highest Take Precedence
        //Set to 1 if the command should have highest priority over time system and other node controls.
        //        1	Bit Vector 1	Bit Vectored Value	“Standard” bit vector

        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
        //        6	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        7	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        8	Bit Vector 2	Bit Vectored Value	1: More Group


        public byte bitvector1;
        /// <summary>
        /// Fields are laid out sequentially with default packing, so fade and groupListPtr are
        /// aligned after the single bytes and padding is inserted; the native struct must match
        /// that.
        /// </summary>
        public byte priority;
        public UInt32 fade;
        public byte room;
        /// <summary>
        /// Points at groupListCount bytes of group numbers; must be IntPtr.Zero when the count is
        /// 0. The memory it points to is owned by the caller and must stay alive for the call.
        /// </summary>
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        /// <summary>
        /// UInt32 on this side even though only bit 0 is used; the isMoreGroup setter casts through
        /// byte, so any bits above 7 are lost on each write.
        /// </summary>
        public UInt32 bitvector2;

        // bitvector 1
        public uint isRelativeLevel { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        public uint isFadeRate { get { return (uint)(bitvector1 & 2) / 2; } set { bitvector1 = (byte)(value * 2 | (bitvector1 & 253u)); } }
        public uint isWaitForGo { get { return (uint)(bitvector1 & 4) / 4; } set { bitvector1 = (byte)(value * 4 | (bitvector1 & 251u)); } }
        public uint isHighestTakePrecedence { get { return (uint)(bitvector1 & 8) / 8; } set { bitvector1 = (byte)(value * 8 | (bitvector1 & 247u)); } }

        // bitvector 2 - as well
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }


    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupTimedOffType_tag // type for timedoff
    {
        // Bit 0: Is Relative Level, Bit 1: Is Fade Rate, Bit 2: Waits For Go, Bit 3: Is Highest Take Precedence, Bit 4: Initial State Relinquish, Bit 5: Delayed State Relinquish, Bit 6: Delayed DimWarn Enabled
        //		Bit 0
        //		Set to 1 if dimming level is relative, otherwise is a absolute dimming level
        //		Bit 1
        //		Set to 1 if fade time is a fade rate, otherwise a fade duration
        //		Bit 2
        //		Set to 1 if waits for go command, otherwise executes immediately.
        //		Bit 3
        //		Set to 1 if highest take precedence, otherwise executes immediately.
        //		Bit 4
        //		Set to 1 if initial state relinquish, otherwise ignored
        //		Bit 5
        //		Set to 1 if delayed state relinquish, otherwise ignored
        //		Bit 6
        //		Set to 1 if delayed DimWarn enabled, otherwise remain in original state after the timed off times expire.




        //        1	Bit Vector 1	Bit Vectored Value	“Standard” bit vector

        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
        //        6	Timed Delayed	0-10*60*4	Time before state switches from initial to delayed in number of 250 msec intervals from 0 to 10 minutes
        //        6	Override Time	0-10*60*4	Time of initial state in number of 250 msec intervals from 0 to 10 minutes
        //        7	Blink Time	0-1*60*4	Time of timed off blink warn blink in number of 250 msec intervals from 0 to 1 minutes

        //        8	Warning Time	0-240	Time of blink warn phase in number of seconds from 0 to 240 seconds
        //        10	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        11	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        12	Bit Vector 2	Bit Vectored Value	1: More Group
        public byte bitvector1;
        public byte priority;
        public UInt32 fade;
        public byte room;
        /// <summary>
        /// Ranges up to 10*60*4 = 2400 intervals cannot fit a byte; values above 255 wrap when
        /// cast.
        /// </summary>
        public byte timedDelayed;
        public byte overrideTime;
        public byte blinkTime;
        /// <summary>
        /// Seconds, not 250 ms intervals like the fields before it.
        /// </summary>
        public byte warningTime;
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        public UInt32 bitvector2;

        // bitvector 1
        public uint isRelativeLevel { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        public uint isFadeRate { get { return (uint)(bitvector1 & 2) / 2; } set { bitvector1 = (byte)(value * 2 | (bitvector1 & 253u)); } }
        public uint isWaitForGo { get { return (uint)(bitvector1 & 4) / 4; } set { bitvector1 = (byte)(value * 4 | (bitvector1 & 251u)); } }
        public uint isHighestTakePrecedence { get { return (uint)(bitvector1 & 8) / 8; } set { bitvector1 = (byte)(value * 8 | (bitvector1 & 247u)); } }
        public uint isInitialStateRelinquish { get { return (uint)(bitvector1 & 16) / 16; } set { bitvector1 = (byte)(value * 16 | (bitvector1 & 239u)); } }
        public uint isDelayedStateRelinquish { get { return (uint)(bitvector1 & 32) / 32; } set { bitvector1 = (byte)(value * 32 | (bitvector1 & 223u)); } }
        /// <summary>
        /// Bit 6, the last flag in this vector; value must be 0 or 1 or it spills into bit 7 and
        /// beyond.
        /// </summary>
        public uint isDelayedBlinkWarnEnabled { get { return (uint)(bitvector1 & 64) / 64; } set { bitvector1 = (byte)(value * 64 | (bitvector1 & 191u)); } }

        // bitvector 2
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }

    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupBlinkWarnType_tag // type for blinkwarn
    {
        //        Bit Vector 1
        //        Bit:0   Blink Warn State, Bit 1   Blink Warn State, Bit 2   Is Fade Rate,
        //        Bit Coded Blink Warn State
        //        00: OFF; 01:OFF Transition To Blink; 10: Blink; 11: Blink Transition To OFF
        //        1	Bit Vector 1	Bit Vectored Value	“Standard” bit vector

        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
        //        6	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        7	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        8	Bit Vector 2	Bit Vectored Value	1: More Group


        public byte bitvector1;
        /// <summary>
        /// A separate byte, not a bit of bitvector1, unlike the fade and timed-off layouts.
        /// </summary>
        public byte isFadeRate;
        public byte priority;
        public UInt32 fade;
        public byte room;
        public byte overrideTime;
        public byte blinkTime;
        public byte warningTime;
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        public UInt32 bitvector2;

        // bitvector 1
        public uint currentBlinkWarnState { get { return (byte)(bitvector1 & 3); } set { bitvector1 = (byte)(value | (bitvector1 & 252u)); } }

        // bitvector 2 
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }



    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupRelinquishType_tag  // type for relinquish
    {
        //Bit 0 (Is Relative Level) should be set to 1 if dimming level is relative, otherwise a absolute dimming level
        //Bit 1 Is Fade Rate) should be set to 1 if fade time is a fade rate, otherwise a fade duration
        //Bit 2 Waits For Go) should be set to 1 if dimming should be delayed until go command is received, otherwise immediate dimming.

        //        1	Bit Vector 1	Bit Vectored Value	“Standard” bit vector

        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
        //        6	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        7	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        8	Bit Vector 2	Bit Vectored Value	1: More Group

        public byte bitvector1;
        public byte priority;
        public UInt32 fade;
        public byte room;
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        public UInt32 bitvector2;

        // bitvector 1
        public uint reserved { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        /// <summary>
        /// Bit 0 is exposed as reserved here, so relative level cannot be set through this struct.
        /// </summary>
        public uint isFadeRate { get { return (uint)(bitvector1 & 2) / 2; } set { bitvector1 = (byte)(value * 2 | (bitvector1 & 253u)); } }
        public uint isWaitForGo { get { return (uint)(bitvector1 & 4) / 4; } set { bitvector1 = (byte)(value * 4 | (bitvector1 & 251u)); } }

        // bitvector 2 - as well
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }





    //    2.2.2.3.14 [LUMACAN_API_MESSAGE_TYPE_GROUP_STATUS_QUERY] Group Status query
    //    This message type is used to request a node to send the dim level, fade rate, and current blinkwarn state for a specified dimming group list.

    //    2.3.0.1.6 Structure Definitions
    //    2.3.0.1.6.1 [LumaCAN_API_SendGroupStatusQueryType_t] LumaCAN_API_SendGroupStatusQueryType_t
    //    This structure used to send a dimming group status query message.

    //    Table 2-26 LumaCAN_API_SendGroupStatusQueryType_t

    //        Item	Parameter Name	Parameter Type	Description
    //        1	Bit Vector 1	Bit Vectored Value	“Standard II” bit vector
    //        2	Room	0-255	Dimming control group room. Use 0xFF for “non-specified”.
    //        3	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
    //        4	Group List Size	0-16	Number of groups in the Group List Byte Array)
    //        5	Bit Vector 2	Bit Vectored Value	1: More Group

    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupStatusQueryType_tag  // type for query
    {
        //Bit 0 - Set to 1 if dimming level is relative, otherwise a absolute dimming level
        //Bit 1 - Set to 1 if fade time is a fade rate, otherwise a fade duration
        //Bit 2 - Set to 1 if dimming should be delayed until go command is received, otherwise immediate dimming.

        //        1	Bit Vector 1	Bit Vectored Value	“Standard II” bit vector
        //        2	Room	0-255	Dimming control group room. Use 0xFF for “non-specified”.
        //        3	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        4	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        5	Bit Vector 2	Bit Vectored Value	1: More Group

        public byte bitvector1;
        /// <summary>
        /// No priority or fade fields in a query; the layout is bitvector1, room, pointer, count,
        /// bitvector2 in that order.
        /// </summary>
        public byte room;
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        public UInt32 bitvector2;

        // bitvector 1
        public uint isLevelWithFade { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }

        // bitvector 2 - as well
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }


    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupStatusResponseType_tag  // type for query
    {
        // Bit 0: Is Dim Level with Fade
        //Set to 1 if dimming command is dim level with a fade, otherwise it signifies a relative dim level
        // Bit 1: Is Fade Rate
        //Set to 1 if fade time is a fade rate, otherwise it signifies a fade duration
        //Bit 2: Blink Warn State
        //01 is blink, otherwise off




        //        1	Bit Vector 1	Bit Vectored Value	“Standard II” bit vector
        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming control group room. Use 0xFF for “non-specified”.
        //        6	Group Status Response Array Pointer	 	Group Response Status Array, must be set to NULL if Group List Size is 0
        //        7	Group List Size	0-44	Number of status responses in the Group Status Response Byte Array)
        //        8	Bit Vector 2	Bit Vectored Value	1: More Group


        public byte bitvector1;
        public byte priority;
        public UInt32 fade;
        public byte room;
        /// <summary>
        /// Points at groupListCount status entries, up to 44, rather than plain group bytes; set to
        /// IntPtr.Zero when the count is 0.
        /// </summary>
        public System.IntPtr groupResponsePairPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        public UInt32 bitvector2;



        // bitvector 1
        public uint isLevelWithFade { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        public uint isFadeRate { get { return (uint)(bitvector1 & 2) / 2; } set { bitvector1 = (byte)(value * 2 | (bitvector1 & 253u)); } }
        /// <summary>
        /// Reads bit 2 only, one bit; a two-bit blink warn state like the blink-warn command uses
        /// does not fit here.
        /// </summary>
        public uint currentBlinkWarnState { get { return (uint)(bitvector1 & 4) / 4; } set { bitvector1 = (byte)(value * 4 | (bitvector1 & 251u)); } }
        // bitvector 2 - as well
        public uint isMoreGroup { get { return (byte)(bitvector2 & 1); } set { bitvector2 = (byte)(value | (bitvector2 & 254u)); } }

    }


    //2.2.2.3.15 [LUMACAN_API_MESSAGE_TYPE_GROUP_BLINK] Group dimming control group, blink command
    //This message is used to instruct a node to blink according to the supplied blink time.
    //2.3.0.1.6 Structure Definitions
    //2.3.0.1.6.1 [LumaCAN_API_SendGroupFadeType_t] LumaCAN_API_SendGroupFadeType_t
    //This structure used to send a dimming group fade message.
    //Table 2-28 LumaCAN_API_SendGroupFadeType_t
    //Item	Parameter Name	Parameter Type	Description
    //1	Blink Time	0-60*4	Blink time in number of 250 msec intervals from 0 to 60 seconds
    //2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
    //3	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
    //4	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
    //5	Group List Size	0-16	Number of groups in the Group List Byte Array)
    //6	Bit Vector 2	Bit Vectored Value	1: More Group

    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    unsafe public struct LumaCAN_API_SendGroupBlinkType_tag  // type for blink
    {
        //        1	Bit Vector 1	Bit Vectored Value	“Standard” bit vector

        //        2	Priority	0-7 or 0-127	Fade priority, 0-7 if node has 3 bit priority, 0-127 if node has 6 bit priority
        //        3	Fade Value	0-65535	Fade value, seconds if fade rate, milliseconds if fade duration
        //        5	Room	0-255	Dimming Control Group room. Use 0xFF for "non-specified".
        //        6	Group List Byte Array Pointer	 	Group List Byte Array, must be set to NULL if Group List Size is 0
        //        7	Group List Size	0-16	Number of groups in the Group List Byte Array)
        //        8	Bit Vector 2	Bit Vectored Value	1: More Group
        public byte blinkTime;
        /// <summary>
        /// Blink time comes first in this layout and there is no fade field, unlike the other group
        /// commands.
        /// </summary>
        public byte priority;
        public byte room;
        public System.IntPtr groupListPtr; // IntPtr is used to convert unmanaged pointer to managed data.
        public UInt32 groupListCount;
        /// <summary>
        /// Declared last and as a byte, unlike the UInt32 bitvector2 in the other group structs, so
        /// the native side must match this size and position.
        /// </summary>
        public byte bitvector1;

        // bitvector 1 - as well 
        public uint isMoreGroup { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }

    }





    // Data structure to be shared in API.
    [StructLayout(LayoutKind.Sequential)] // This is really important!  Make a tag for easier searching
    public struct LumaCAN_API_SubnetPublish_ParamTypes_tag
    {
        //        System Subnet Status Publish 0x08
        //        Provides for the following
        //        1. Subnet Status Change Query
        //        2. Subnet Status Update
        //Bit 7 6 5 4 3 2 1 0
        //2Reserved


        //        1	Message Number	0-255	Message Number
        //        2	Bit Vector 1	Bit Vectored Value	Bit Vectored Value
        //        3	Subnet Number	1-16	Subnet Number 1-16

        public byte messageNum;
        /// <summary>
        /// Bit 0 selects status update versus change query; bits 1-7 are reserved.
        /// </summary>
        public byte bitvector1;
        /// <summary>
        /// Valid range 1-16; 0 is outside it.
        /// </summary>
        public byte subnetNumber;


        // Access to bit-vector
        public uint statusUpdateOrChange { get { return (byte)(bitvector1 & 1); } set { bitvector1 = (byte)(value | (bitvector1 & 254u)); } }
        /// <summary>
        /// Covers bits 1-7 as one value; the getter divides by 2, so a raw byte of 0x06 reads as 3.
        /// The setter writes value*2 over bits 1-7, and any bits past the byte are dropped.
        /// </summary>
        public uint reservedFlags { get { return (uint)((uint)(bitvector1 & 254)) / 2; } set { bitvector1 = (byte)((value * 2) | (bitvector1 & 1u)); } }

    }





