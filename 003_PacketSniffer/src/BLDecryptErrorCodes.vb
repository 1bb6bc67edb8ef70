''' <summary>
''' Turns a numeric code reported by a controller into display text. Codes 1 to 156 are faults.
''' Codes 134 to 141 are status changes. Codes 220 and 221 report whether a node is online. Codes
''' 240 to 244 are task watchdog expiries. Every other value falls through to a generic message, so
''' the method always returns text.
''' </summary>
Class BLDecryptErrorCodes
	
	''' <summary>
	''' A stateless lookup that accepts any Integer. Zero, negatives and values in the gaps (157 to
	''' 219, 222 to 239, above 244) all reach Case Else instead of failing.
	''' </summary>
	Public Function getErrorName(ByVal passednumber As Integer) As String
		' errormsg starts with no value because every Case branch, the Case Else branch and the
		' Catch block each assign it before the single Return at the end.
		Dim errormsg As String
		
		' The whole lookup sits inside the Try, so any exception raised while choosing the text
		' ends in the Catch assignment instead of reaching the caller.
		Try
			
			' Most messages end with ". Code N" so text copied out of a log still carries the
			' number. The status and online entries (134 to 141, 220, 221) carry no number.
			Select Case passednumber
				
				' Each Case names exactly one value, and no value repeats across the 163 numbered
				' cases, so branch order never changes which text is picked; a new code needs only
				' a new Case with an unused number.
				Case 1
					' Codes 1 to 4 are the four LumaCan allocation failures, in this order: fire
					' event, node ID query, property write, property query.
					errormsg = "Unable to Allocate Memory for LumaCan Fire Event. Code 1"
					
				Case 2
					errormsg = "Unable to Allocate Memory for LumaCan node ID query. Code 2"
					
				Case 3
					errormsg = "Unable to Allocate Memory for LumaCan Property Write. Code 3"
					
				Case 4
					errormsg = "Unable to Allocate Memory for LumaCan Property Query. Code 4"
					
				Case 5
					errormsg = "Error allocating memory for switch event message to the assigned areas. Code 5"
					
				Case 6
					errormsg = "Error Polling Switch. Code 6"
					
				' Codes 7 to 9 follow the node ID query in step order: set DTR1 to the device
				' type, read the device type, then read the sub-type.
				Case 7
					errormsg = "Error setting DTR1 to point to the device type during a node ID query. Code 7"
					
				Case 8
					errormsg = "Error reading the Device Type using DTR during a node ID query. Code 8"
					
				Case 9
					errormsg = "Error reading the Device Sub-type using DTR during a node ID query. Code 9"
					
				' Codes 10 and 11 are the transmit failures for the two reply messages, property
				' reply and node ID reply, and both give too many errors as the cause.
				Case 10
					errormsg = "Unable to transmit LumaCan property reply message. Too many errors. Code 10"
					
				Case 11
					errormsg = "Unable to transmit LumaCan node ID reply message. Too many errors. Code 11"
					
				Case 12
					errormsg = "Unable to allocate memory while creating a record to add a device. Code 12"
					
				Case 13
					errormsg = "Response error from a photo cell while polling for the photocell level using a short address. Code 13"
					
				Case 14
					errormsg = "Failure to add a record to insert a device due to an unrecognized Device Type. Code 14"
					
				' Codes 14 and 15 both blame an unrecognised device type; they differ only in
				' whether a record or a device was being added.
				Case 15
					errormsg = "Failure to add a device due to an unrecognized Device Type. Code 15"
					
				' Numbers with no defined meaning still get their own entry, so they are reported
				' as known but unassigned rather than as unknown.
				Case 16
					errormsg = "Unassigned Error. Code 16"
					
				Case 17
					errormsg = "Area controller detects an unknown request to change context. Code 17"
					
				Case 18
					errormsg = "Invalid attempt to assign an out-of-range short address to a ballast during a GUI Property Write. Code 18"
					
				Case 19
					errormsg = "Invalid sub-property number given for a short address write to a ballast during a GUI Property Write. Code 19"
					
				Case 20
					errormsg = "Response error from an Occ Sensor while reading the output state using a short address. Code 20"
					
				' Code 21 is one of five unassigned numbers below 157, with 16, 27, 50 and 51. All
				' five share the same wording and differ only in the Code suffix.
				Case 21
					errormsg = "Unassigned Error. Code 21"
					
				' Ballast property errors can be read back to the property number. Property 0 is
				' code 22, and properties 1 to 12 are codes 30 to 41, so property = code - 29; for
				' example, code 35 gives property 6, Emergency Level AB.
				Case 22
					errormsg = "Response error reading ballast property 0 (number of cached properties). Code 22"
					
				' Most query/write pairs put the query first: 23/24, 25/26, 28/29, 77/78 and
				' 79/80. The photocell pair 97/98 puts the write first, so whether a code is odd
				' or even does not tell a query from a write.
				Case 23
					errormsg = "Unsupported property number from GUI during a Ballast Property Query. Code 23"
					
				Case 24
					errormsg = "Unsupported property number from GUI during a Ballast Property Write. Code 24"
					
				Case 25
					errormsg = "Response error from a ballast while doing a GUI Ballast Property Query. Code 25"
					
				Case 26
					errormsg = "Response error from a ballast while setting DTR in a GUI Write Ballast Property. Code 26"
					
				Case 27
					errormsg = "Unassigned Error. Code 27"
					
				Case 28
					errormsg = "Response error from a switch while doing a GUI Ballast Property Query. Code 28"
					
				Case 29
					errormsg = "Response error from a switch while doing a GUI Write Ballast Property. Code 29"
					
				Case 30
					errormsg = "Response error reading ballast property 1 (Feature Byte). Code 30"
					
				Case 31
					errormsg = "Response error reading ballast property 2 (Minimum Level A). Code 31"
					
				Case 32
					errormsg = "Response error reading ballast property 3 (Minimum Level B). Code 32"
					
				Case 33
					errormsg = "Response error reading ballast property 4 (Maximum Level A). Code 33"
					
				Case 34
					errormsg = "Response error reading ballast property 5 (Maximum le Level vel B). Code 34"
					
				Case 35
					errormsg = "Response error reading ballast property 6 (Emergency Level AB). Code 35"
					
				Case 36
					errormsg = "Response error reading ballast property 7 (Power on Level AB). Code 36"
					
				Case 37
					errormsg = "Response error reading ballast property 8 (Load shed Level -1 AB). Code 37"
					
				Case 38
					errormsg = "Response error reading ballast property 9 (Load shed Level -2 AB). Code 38"
					
				Case 39
					errormsg = "Response reading ballast property 10 (Load Shed Level -3 AB). Code 39"
					
				Case 40
					errormsg = "Response error reading ballast property 11 (Fire Level AB). Code 40"
					
				Case 41
					errormsg = "Response error reading ballast property 12 (PDO Duration Time). Code 41"
					
				' Switch properties 0 and 1 are codes 42 and 43, property = code - 42. Occupancy
				' sensor properties 0 to 5 follow at 44 to 49, property = code - 44, so 47 is
				' property 3, PIR Sensitivity.
				Case 42
					errormsg = "Response error reading switch property 0 (Number of Cached Properties). Code 42"
					
				Case 43
					errormsg = "Response error reading switch property 1 (Feature Byte). Code 43"
					
				Case 44
					errormsg = "Response error reading occupancy sensor property 0 (Number of Cached Properties). Code 44"
					
				Case 45
					errormsg = "Response error reading occupancy sensor property 1 (Feature Byte). Code 45"
					
				Case 46
					errormsg = "Response error reading occupancy sensor property 2 (Time Delay). Code 46"
					
				Case 47
					errormsg = "Response error reading occupancy sensor property 3 (PIR Sensitivity). Code 47"
					
				Case 48
					errormsg = "Response error reading occupancy sensor property 4 (US Sensitivity). Code 48"
					
				Case 49
					errormsg = "Response error reading occupancy sensor property 5 (Light Level Threshold). Code 49"
					
				' Two adjacent unassigned numbers. They are kept so the numbering stays continuous
				' and neither falls through to the unknown-code text.
				Case 50
					errormsg = "Unassigned Error. Code 50"
					
				Case 51
					errormsg = "Unassigned Error. Code 51"
					
				Case 52
					errormsg = "Error removing ballast from sorting table after a new short address has been assigned. Code 52"
					
				Case 53
					errormsg = "Unable to store long address (ballast without a short address) into sorting table. Code 53"
					
				Case 54
					errormsg = "Using the long addresses search, didn’t discover the ballast that responded to 'Missing Short Address Query'. Code 54"
					
				' Codes 55 to 59 cover task and timer setup: create the area task, start it,
				' create the dimming timer, create the daylight timer, start the daylight timer.
				' Only the daylight timer has a start entry.
				Case 55
					errormsg = "Error creating area task. Code 55"
					
				Case 56
					errormsg = "Error starting area task. Code 56"
					
				Case 57
					errormsg = "Error creating dimming timer. Code 57"
					
				Case 58
					errormsg = "Error creating daylight timer. Code 58"
					
				Case 59
					errormsg = "Error starting daylight timer. Code 59"
					
				Case 60
					errormsg = "Unable to allocate memory for a Dimmer Timed Off Event from LumaCan to Device Manager. Code 60"
					
				Case 61
					errormsg = "Invalid property number given from GUI while doing a Bus Controller Property Query. Code 61"
					
				Case 62
					errormsg = "Invalid sub property 0 given from GUI while doing a Bus Controller Property Query. Code 62"
					
				Case 63
					errormsg = "Invalid sub property 1 given from GUI while doing a Bus Controller Property Write. Code 63"
					
				Case 64
					errormsg = "Invalid sub property 0 given from GUI while doing a Bus Controller Property Write. attempt to write using invalid property number to area controller. Code 64"
					
				' Code 65 has the same wording as code 61, so only the Code suffix tells them
				' apart in a log.
				Case 65
					errormsg = "Invalid property number given from GUI while doing a Bus Controller Property Query. Code 65"
					
				' Codes 66 to 69 follow the long address read in the order the texts give: set
				' DTR1, then read the high, middle and low byte.
				Case 66
					errormsg = "Error setting DTR1 to read the high long address byte while detecting a ballast on SN. Code 66"
					
				Case 67
					errormsg = "Response error reading the high long address byte of a ballast with a short address during detection. Code 67"
					
				Case 68
					errormsg = "Response error reading the middle long address byte of a ballast with a short address during detection. Code 68"
					
				Case 69
					errormsg = "Response error reading the low long address byte of a ballast with a short address during detection. Code 69"
					
				Case 70
					errormsg = "Invalid attempt by GUI to update property for unknown device type through the device manager. Code 70"
					
				Case 71
					errormsg = "Invalid attempt by GUI to read property from an invalid device type through the device manager. Code 71"
					
				Case 72
					errormsg = "Invalid attempt by GUI to write property to an invalid device type through the device manager. Code 72"
					
				Case 73
					errormsg = "Invalid attempt by GUI to send an invalid command code through the device manager. Code 73"
					
				Case 74
					errormsg = "Failed to clear the long address sorting table (for unassigned short address ballast). Code 74"
					
				Case 75
					errormsg = "Failure during the creation and start of the RTOS timers. Code 75"
					
				Case 76
					errormsg = "Undefined switch event in area controller. Code 76"
					
				Case 77
					errormsg = "Response error from a photocell during a GUI Photocell Property Query. Code 77"
					
				Case 78
					errormsg = "Response error from a photocell during a GUI Photocell Property Write. Code 78"
					
				Case 79
					errormsg = "Response error from a occupancy sensor during a GUI Occ Sensor Property Query. Code 79"
					
				Case 80
					errormsg = "Response error from a occupancy sensor during a GUI Occ Sensor Property Write. Code 80"
					
				Case 81
					errormsg = "Invalid sub property 1 given from GUI while doing a Bus Controller Property Query for zones. Code 81"
					
				Case 82
					errormsg = "Response error from a ballast while sending a load shed command. Code 82"
					
				' Photocell properties 0 and 1 are codes 83 and 84, property = code - 83. They are
				' the same cached-count and feature-byte pair that begins the ballast (22, 30),
				' switch (42, 43) and occupancy sensor (44, 45) groups.
				Case 83
					errormsg = "Response error reading photocell property 0 (Number of Cached Properties). Code 83"
					
				Case 84
					errormsg = "Response error reading photocell property 1 (Feature Byte). Code 84"
					
				Case 85
					errormsg = "Response error from a ballast while sending fire command. Code 85"
					
				Case 86
					errormsg = "Unable to allocate memory for LumaCan load shed event. Code 86"
					
				Case 87
					errormsg = "Illegal outgoing LumaCan message type. Code 87"
					
				Case 88
					errormsg = "Response error reading a device’s firmware version during a Node ID Query. Code 88"
					
				' Codes 89 and 90 are the two hops of a dimmer fade event: LumaCan to Device
				' Manager, then Device Manager to the area.
				Case 89
					errormsg = "Unable to allocate memory for a Dimmer Fade Event from LumaCan to Device Manager. Code 89"
					
				Case 90
					errormsg = "Unable to allocate memory for a Dimmer Fade Event from the Device Manager to the area. Code 90"
					
				' Codes 91 and 92 split flash storage of the configuration database into its erase
				' step and its programming step.
				Case 91
					errormsg = "Hardware error detected while erasing Flash memory to store the configuration database. Code 91"
					
				Case 92
					errormsg = "Hardware error detected while programming the configuration database in the Flash memory. Code 92"
					
				Case 93
					errormsg = "Error setting DTR1 to Pty Number command during a Ballast Property Write. Code 93"
					
				Case 94
					errormsg = "Error executing the STORE_DTR_TO_DTR1 command during a Ballast Property Write. Code 94"
					
				Case 95
					errormsg = "Error reading occupancy sensor property (undefined property number). Code 95"
					
				' The limit of 64 appears in three texts: 96 for ballasts found in a long address
				' scan, and 130 and 146 for the highest short address.
				Case 96
					errormsg = "More than 64 ballasts were detected while scanning for long addresses. Code 96"
					
				Case 97
					errormsg = "Unsupported property number from GUI during a Photocell Property Write. Code 97"
					
				Case 98
					errormsg = "Unsupported property number from GUI during a Photocell Property Query. Code 98"
					
				Case 99
					errormsg = "Target foot candle assignment from GUI is out of range (must be within MIN_LIGHT MAX_LIGHT). Code 99"
					
				Case 100
					errormsg = "Compensation from GUI is out of range (must be within 0-100). Code 100"
					
				Case 101
					errormsg = "The switch polling function cannot allocate memory for a LumaCan message. Code 101"
					
				Case 102
					errormsg = "Response error from a switch while polling for a state change using a short address. Code 102"
					
				Case 103
					errormsg = "Response error from a switch while reading it’s ‘trash can’. Code 103"
					
				' Codes 104 to 113 are allocation failures for messages to the GUI. Writes 105 to
				' 109 cover switch, photocell, occ sensor, ballast and bus controller. Queries 110
				' to 113 repeat the first four in the same order, so query code = write code + 5
				' (for example, write 107 pairs with query 112). The bus controller has no query
				' entry.
				Case 104
					errormsg = "Cannot allocate memory for Node ID Query to send a LumaCan message to GUI. Code 104"
					
				Case 105
					errormsg = "Cannot allocate memory for Switch Property Write to send a LumaCan message to GUI. Code 105"
					
				Case 106
					errormsg = "Cannot allocate memory for Photocell Property Write to send a LumaCan message to GUI. Code 106"
					
				Case 107
					errormsg = "Cannot allocate memory for Occ Sensor Property write to send a LumaCan message to GUI. Code 107"
					
				Case 108
					errormsg = "Cannot allocate memory for Ballast Property Write to send a LumaCan message to GUI. Code 108"
					
				Case 109
					errormsg = "Cannot allocate memory for Bus Controller Property Write to send a LumaCan message to GUI. Code 109"
					
				Case 110
					errormsg = "Cannot allocate memory for Switch Property Query to send a LumaCan message to GUI. Code 110"
					
				Case 111
					errormsg = "Cannot allocate memory for Photocell Property Query to send a LumaCan message to GUI. Code 111"
					
				Case 112
					errormsg = "Cannot allocate memory for Occ Sensor Property Query to send a LumaCan message to GUI. Code 112"
					
				Case 113
					errormsg = "Cannot allocate memory for Ballast Property Query to send a LumaCan message to GUI. Code 113"
					
				Case 114
					errormsg = "Response error from an Occ Sensor while polling for a state change using a short address. Code 114"
					
				Case 115
					errormsg = "Cannot allocate memory for Area Mode Control to send a message to the areas. Code 115"
					
				Case 116
					errormsg = "Duplicate short address detected. Code 116"
					
				Case 117
					errormsg = "Cannot allocate memory to send a LumaCan message to Power Manager to download power buffers. Code 117"
					
				Case 118
					errormsg = "Cannot allocate memory to send a LumaCan message to Power Manager to ack the memory block. Code 118"
					
				' Codes 119 to 121 are the three ack waits of a power buffer transfer, numbered in
				' the order metadata ack, data ack, final data ack.
				Case 119
					errormsg = "Timed out waiting for metadata ack (power buffer xfer) message from GUI. Code 119"
					
				Case 120
					errormsg = "Timed out waiting for data ack (power buffer xfer) message from GUI. Code 120"
					
				Case 121
					errormsg = "Timed out waiting for final data ack (power buffer xfer) message from GUI. Code 121"
					
				Case 122
					errormsg = "Error adding device information to table. Code 122"
					
				Case 123
					errormsg = "Invalid sub property 0 (zone) given from GUI while doing a Bus Controller Property Write to a zone that is out-of-range. Code 123"
					
				Case 124
					errormsg = "Undefined message context in After Hour Mode. Code 124"
					
				Case 125
					errormsg = "Error starting the Power Manager task. Code 125"
					
				Case 126
					errormsg = "Value written to ballast Response Time property exceeded 2 (Bus Controller Write). Code 126"
					
				Case 127
					errormsg = "Error while adding a device of type 'ballast'. This table entry is already taken. Code 127"
					
				Case 128
					errormsg = "Error while removing a device of type ballast from the device table. Code 128"
					
				' Codes 129 and 130 are the two ways a short address write can be refused here:
				' the address is already assigned, or it is out of range.
				Case 129
					errormsg = "Invalid attempt to write a short address that is already assigned to a ballast. Code 129"
					
				Case 130
					errormsg = "Invalid attempt to write a short address that is out-of-range, 64 is the max short address. Code 130"
					
				Case 131
					errormsg = "Error reading a ballast’s subtype after a short address write in a 'Bus Controller Write'. Code 131"
					
				' This number keeps an entry even though its text says it is no longer used, so a
				' code received from older firmware still maps to a message.
				Case 132
					errormsg = "Not used, reassigned to 152. Code 132"
					
				Case 133
					errormsg = "Conflict error, more than 1 ballast with no short address detected on  SectorNet while writing a Long Address. Code 133"
					
				' Codes 134 to 141 share one text, so a caller cannot tell them apart from the
				' returned string. It has to keep the number if the difference matters.
				Case 134
					errormsg = "Status Changed"
					
				Case 135
					errormsg = "Status Changed"
					
				Case 136
					errormsg = "Status Changed"
					
				Case 137
					errormsg = "Status Changed"
					
				Case 138
					errormsg = "Status Changed"
					
				Case 139
					errormsg = "Status Changed"
					
				Case 140
					errormsg = "Status Changed"
					
				Case 141
					errormsg = "Status Changed"
					
				' Codes 142 to 145 form two pairs, each with the subtype read before the firmware
				' version read. 142 and 143 come after detecting a new device, and 144 and 145
				' after scanning SN.
				Case 142
					errormsg = "Error reading a device’s subtype after detecting a new device on SN. Code 142"
					
				Case 143
					errormsg = "Error reading a device’s firmware version after detecting a new device on SN. Code 143"
					
				Case 144
					errormsg = "Error reading a device’s subtype after scanning SN for devices. Code 144"
					
				Case 145
					errormsg = "Error reading a device’s firmware version after scanning SN for devices. Code 145"
					
				' Codes 146 to 150 follow a photocell calibration request through its checks and
				' actions: address range, photocell type, sensor selection 1 to 3, setting DTR,
				' then the calibrate command.
				Case 146
					errormsg = "Invalid attempt to write a short address that is an out-of-range (64 is the max short address) to a access a photocell for Calibration. Code 146"
					
				Case 147
					errormsg = "Invalid attempt to calibrate, the device at the short address given by the GUI is not identified as a photocell type. Code 147"
					
				Case 148
					errormsg = "Invalid sub property 1 (photocell selection) given from GUI while doing a Bus Controller Property Write to calibrate a photocell (value = 1-3). Code 148"
					
				Case 149
					errormsg = "Error setting DTR to the sensor to be calibrated (1 = Center Sensor, 2 = Side Sensor, 3 = Both Sensors). Code 149"
					
				Case 150
					errormsg = "Response error after commanding the Photocell to calibrate the sensors. Code 150"
					
				' Codes 151 and 152 are the lower and upper LED state properties, 104 and 105.
				' Code 152 is also the number that code 132's text names.
				Case 151
					errormsg = "Response error reading Switch property 104 (Lower LED States). Code 151"
					
				Case 152
					errormsg = "Response error reading Switch property 105 (Upper LED States). Code 152"
					
				Case 153
					errormsg = "Response error reading Switch properties 2-17 (button configuration assignments). Code 153"
					
				Case 154
					errormsg = "Response error reading Switch property 50 (Number of Switches). Code 154"
					
				Case 155
					errormsg = "Unable to allocate memory for LumaCan message to GUI (Ballast Detected with an Unassigned Short Address). Code 155"
					
				Case 156
					errormsg = "Response Error Reading Ballast Property 15 (Power On Restore). Code 156"
					
				' 220 and 221 describe the node's online state rather than a fault, so their text
				' has no code suffix.
				Case 220
					errormsg = "Offline"
					
				Case 221
					' The text Live is returned here and also by the Catch block, so a caller
					' comparing strings cannot tell a real code 221 from the exception path.
					errormsg = "Live"
					
				' Codes 240 to 244 map one to one onto the controller's tasks. The low digit picks
				' the task: 0 Hal, 1 LumaCan, 2 Device, 3 Power, 4 Area Manager.
				Case 240
					errormsg = "Watchdog timer expired for the Hal Manager Task. Code 240"
					
				Case 241
					errormsg = "Watchdog timer expired for the LumaCan Manager Task. Code 241"
					
				Case 242
					errormsg = "Watchdog timer expired for the Device Manager Task. Code 242"
					
				Case 243
					errormsg = "Watchdog timer expired for the Power Manager Task. Code 243"
					
				Case 244
					errormsg = "Watchdog timer expired for the Area Manager Task. Code 244"
					
				' The & operator converts the Integer to decimal text, so 157 becomes "Unkown
				' Error Code - 157" and -1 becomes "Unkown Error Code - -1".
				Case Else
					' Case Else is the only branch that builds its text at run time. Every other
					' branch assigns a fixed literal, so only unknown codes produce wording that
					' depends on the argument.
					errormsg = "Unkown Error Code - " & passednumber
			End Select
			
		Catch ex As Exception
			' This is reached only when an exception interrupts the Select. It assigns the same
			' literal as code 221, so the method still returns a non-empty string.
			errormsg = "Live"
		End Try
		
		' This is the single exit point. errormsg holds whichever text the Select or the Catch
		' chose, and it is never Nothing, because each path assigns either a literal or a
		' concatenation.
		Return errormsg
	End Function
End Class
