' Tracks one sector-network node as the sniffer sees it: process_packet takes packets addressed to
' or from the node and updates its level fields and its table of device properties. Reply frames
' are matched to the command of the query they answer. Read replies (0x1C6) update a property's
' value and verify earlier writes, and write replies (0x130) record what the device echoed back.
' The display properties expose the level fields by index 0 to 3. Shared helpers read and write
' 16-byte pages of memory stored in DataTables and save a table to XML.
Imports System.Runtime.Remoting
Imports System.Data
Public Class SectorNode
    Inherits GenericNode

    ''' <summary>
    ''' The four level fields start at -1, so the display shows -1 until a matching reply or
    ''' broadcast arrives.
    ''' </summary>
    Public Output_Data As Integer = -1
    Public Input_Data As Integer = -1
    Public Next_Input As Integer = -1
    Public Illumination As Integer = -1
    Public respdata(255) As Byte
    Public respcount As Byte
    Public resptypdata(255) As Byte
    Public resptypcount As Byte
    Public Master As Integer
    Public tokeninit As Boolean = False
    Public lasttokentime As DateTime
    Public tokentriptime As TimeSpan
    Public longtokentriptime As TimeSpan
    Public shorttokentriptime As TimeSpan
    Public Tokenpasstime As TimeSpan

    ''' <summary>
    ''' Casts the base parent to SectorNetwork; a parent of another reference type makes the cast
    ''' throw.
    ''' </summary>
    Public Shadows ReadOnly Property parent() As SectorNetwork
        Get
            Return CType(MyBase.parent, SectorNetwork)
        End Get

    End Property


    ''' <summary>
    ''' Bits above the low four of the address pick the row by position, and the low four pick the
    ''' byte, so 0x123 reads row 18, byte 3. Rows must be in address order, each holding at least 16
    ''' bytes.
    ''' </summary>
    Public Shared Function getbyte(ByVal address As UInt32, ByVal table As DataTable) As Byte
        Dim pagebytes() As Byte
        pagebytes = CType(table.Rows(address >> 4)("Data"), Byte())
        Return pagebytes(address And &HF)
    End Function
    Public Shared Function setbyte(ByVal address As UInt32, ByVal table As DataTable, ByVal data As Byte) As Byte
        Dim pagebytes() As Byte
        pagebytes = CType(table.Rows(address >> 4)("Data"), Byte())
        ' The array is changed in place and then assigned back to the row's Data cell.
        pagebytes(address And &HF) = data
        table.Rows(address >> 4)("Data") = pagebytes
    End Function

    ''' <summary>
    ''' Counts the set bits of data by shifting it right and testing bit 0; after eight shifts the
    ''' byte is zero, so the ninth pass adds nothing. For example, 0xB4 gives 4.
    ''' </summary>
    Private Function chksum(ByVal data As Byte) As Byte
        Dim temp As Byte = 0
        Dim loopcount As Byte = 0
        While loopcount <= 8
            If (data And 1) Then
                temp += 1
            End If
            data = data >> 1
            loopcount += 1
        End While
        Return temp
    End Function


    Public Overrides Sub process_packet(ByRef genPacket As GenericPacket)
        ' The packet is skipped unless this node is its source or its destination.
        If genPacket.SourceID <> node_id And genPacket.DestID <> node_id Then Exit Sub
        ' This is an exact type match, so subclasses of SectorPacket are skipped as well.
        If genPacket.GetType IsNot Type.GetType("PacketSniffer.SectorPacket") Then Exit Sub
        Dim temppacket As SectorPacket = CType(genPacket, SectorPacket)
        Select Case temppacket.cmd
            Case &H300
                ' Command 0x300 carries the level that DisplayProperty shows at index 3 under the
                ' "DAPC" label.
                Illumination = temppacket.Data_pkt
                ' The update flag is always set while holding this node's lock.
                SyncLock Me
                    L3_updatenode = True
                End SyncLock
        End Select

        Dim disppacket(15) As Byte
        Dim temppackbytes(15) As Byte
        ' Backwards frames are replies, so they are told apart by the command of the query they
        ' answer (MyQueried_Pkt).
        If temppacket.PacketType = SectorPacket.t_FrameType.Backwards Then
            Select Case temppacket.MyQueried_Pkt.cmd

                Case &H199
                    node_type = temppacket.Data_pkt
                    node_type_text = [Enum].GetName(GetType(SectorPacket.SectornetDeviceType), temppacket.Data_pkt)
                    ' The node type decides which property names exist, so the name table is
                    ' rebuilt as soon as the type is known.
                    update_propertie_names()
                    SyncLock Me
                        L3_updatenode = True
                    End SyncLock
                Case &H1A8
                    Output_Data = temppacket.Data_pkt
                    SyncLock Me
                        L3_updatenode = True
                    End SyncLock
                Case &H1A7
                    Input_Data = temppacket.Data_pkt
                    SyncLock Me
                        L3_updatenode = True
                    End SyncLock
                Case &H1A9
                    Next_Input = temppacket.Data_pkt
                    SyncLock Me
                        L3_updatenode = True
                    End SyncLock
                Case &H1C6
                    ' Properties are keyed by {0, MyDTR1} of the query, the same key that
                    ' update_propertie_names registers.
                    Dim tempprop As Sector_property = CType(propertydata.SearchProp(New Byte() {&H0, temppacket.MyQueried_Pkt.MyDTR1}), Sector_property)
                    If tempprop Is Nothing Then
                        ' A property seen for the first time is preset with the value just read,
                        ' so its first reading never counts as a change.
                        tempprop = New Sector_property()
                        tempprop.readval = temppacket.Data_pkt
                    End If

                    If tempprop.readval <> temppacket.Data_pkt Then
                        GenericNetwork.testmsg("Property Changed", parent, node_id)
                        tempprop.changecount += 1
                    End If
                    tempprop.readval = temppacket.Data_pkt
                    ' wrflag is set by an earlier write reply; if the read-back value differs from
                    ' what was written, an error is counted and writeval is synced so the same
                    ' mismatch is not counted again.
                    If tempprop.wrflag = True Then
                        If tempprop.writeval <> tempprop.readval Then
                            GenericNetwork.testmsg("Property Verify Error", parent, node_id)
                            tempprop.errorval += 1
                            tempprop.writeval = tempprop.readval
                        End If
                    End If
                    propertydata.publish(tempprop, New Byte() {&H0, temppacket.MyQueried_Pkt.MyDTR1})
                Case &H130
                    Dim tempprop As Sector_property = CType(propertydata.SearchProp(New Byte() {&H0, temppacket.MyQueried_Pkt.MyDTR1}), Sector_property)
                    If tempprop Is Nothing Then
                        tempprop = New Sector_property()
                    End If
                    ' Write replies compare the value the device echoed with the value sent in the
                    ' query (MyDTR); a mismatch counts as a write error, but wrflag is set either
                    ' way.
                    tempprop.writeresp = temppacket.Data_pkt

                    tempprop.writeval = temppacket.MyQueried_Pkt.MyDTR

                    If tempprop.writeval <> tempprop.writeresp Then
                        GenericNetwork.testmsg("Property Write Error", parent, node_id)
                        tempprop.errorval += 1

                    End If
                    tempprop.wrflag = True
                    propertydata.publish(tempprop, New Byte() {&H0, temppacket.MyQueried_Pkt.MyDTR1})
            End Select
        End If
        Select Case temppacket.cmd
            Case &H199
                ' Outgoing 0x199 type queries are flagged before the base class handles the
                ' packet.
                temppacket.isquery = True
        End Select
        MyBase.process_packet(genPacket)
    End Sub

    Sub update_propertie_names()

        propertydata.namedic.Clear()

        ' Only node type 5 (5 - 2 = 3) gets names. Each defined BALAST_PROPERTY value from 0 to
        ' 254 becomes a name with underscores turned to spaces and its number added, so 2 becomes
        ' "Minimum Level A [2]".
        Select Case node_type - 2
            Case 3
                For s As Integer = 0 To 254
                    Dim tempname As String = [Enum].GetName(GetType(BALAST_PROPERTY), s)
                    ' GetName returns Nothing for undefined values such as 16 to 49, and VB treats
                    ' Nothing as equal to "", so those numbers are skipped.
                    If tempname <> "" Then
                        tempname = tempname.Replace("_", " ")
                        tempname = tempname & " [" & s & "]"
                        propertydata.addproperty(tempname, New Byte() {&H0, CByte(s)})
                    End If
                Next
            Case 0

            Case 1

            Case 2

        End Select


    End Sub

    ''' <summary>
    ''' Gives labels whose indexes match DisplayProperty; any other index gives "Unknown".
    ''' </summary>
    Default Public Overrides ReadOnly Property Displayitems(ByVal index As Integer) As String
        Get
            Select Case index
                Case 0
                    Return "Output"
                Case 1
                    Return "Input"
                Case 2
                    Return "Next Input"
                Case 3
                    Return "DAPC"
            End Select
            Return "Unknown"
        End Get

    End Property

    Public Overrides ReadOnly Property DisplayProperty(ByVal index As Integer) As String
        Get
            Dim desiredvalue = "Not Assigned"
            Select Case index
                Case 0
                    desiredvalue = Output_Data.ToString
                Case 1
                    desiredvalue = Input_Data.ToString
                Case 2
                    desiredvalue = Next_Input.ToString
                Case 3
                    desiredvalue = Illumination.ToString
                Case Else
                    desiredvalue = "None"
            End Select
            Return desiredvalue
        End Get
    End Property

    Public Shared Sub writefile(ByVal file As String, ByVal data As DataTable)
        ' DataTable.WriteXml needs a table name, so one is set before writing, which overwrites
        ' any name the table already had.
        data.TableName = "Memory Table"
        Using writer As New System.IO.StreamWriter(file)
            data.WriteXml(writer)
        End Using
    End Sub


    ''' <summary>
    ''' Only the values defined here get names in update_propertie_names; the numbers are used as
    ''' the second byte of each property key.
    ''' </summary>
    Public Enum BALAST_PROPERTY
        Cachenum = 0
        Feature_Byte = 1
        Minimum_Level_A = 2
        Minimum_Level_B = 3
        Maximum_Level_A = 4
        Maximum_Level_B = 5
        Emergency_state_level_A_B = 6
        Power_on_Level_A_B = 7
        Load_Shed_1_level_A_B = 8
        Load_Shed_2_level_A_B = 9
        Load_Shed_3_level_A_B = 10
        Fire_Level_A_B = 11
        PDO_Duration_Time = 12
        Actual_Level_A = 13
        Actual_Level_B = 14
        Power_On_Restore = 15
        '16 to 49 Reserved
        Long_address_H = 50
        Long_address_M = 51
        Long_address_L = 52
        Groups_0_7_A = 53
        Groups_8_15_A = 54
        Groups_16_23_A = 55
        Groups_24_31_A = 56
        Groups_0_7_B = 57
        Groups_8_15_B = 58
        Groups_16_23_B = 59
        Groups_24_31_B = 60
        Lamp_Hours_A = 61
        Lamp_Hours_B = 62
        Burn_in_Hrs_Remaining = 63
        Standby_Line_Wattage_120V = 64
        Standby_Line_Wattage_277V = 65
        BW_Blink_Time = 66
        Lamp_Wattage = 67
        Short_Address = 200
        Type = 201
        Sub_type = 202
        Firmware_Version = 203
        Current_Required_from_Bus = 204
        ENG_subversion = 205
        Network_Status = 100
        Device_Status = 101
        Commanded_level_A = 102
        Commanded_level_B = 103
        Device_Failure_Code = 104
        '105 - Reserved
        '106 - Reserved
        Fade_rate_A = 107
        Fade_rate_B = 108
        PDO_Fade_Rate_A = 109
        PDO_Fade_Rate_B = 110
        PDO_Level_A = 111
        PDO_Level_B = 112
        Analog_Input_Level = 113
        Search_Address_1 = 114
        Search_Address_2 = 115
        Search_Address_3 = 116
        Ballast_Wattage = 117
        ReadBack1 = 118
        '119 - 128 - Reserved
        '129 - Reserved
        '130 - Reserved
        '131 - Reserved
        '132 - Reserved
        '133 - Reserved
        '134 - Reserved
        '135 - Reserved
        '136 - Reserved
        '137 - Reserved
        '138 - Reserved
    End Enum
    Public resetstatistics As Boolean


    Public flashmem As New System.Data.DataTable
    Public eeprom As New System.Data.DataTable

    Sub New()
        MyBase.New()
        propertydata = New Nodeproperty(Me)
        node_type_text = "Unknown"
        resetstatistics = True
        ' These column types match getbyte and setbyte, which read the Data cell as Byte().
        flashmem.Columns.Add("Address", System.Type.GetType("System.UInt32"))
        flashmem.Columns.Add("Data", System.Type.GetType("System.Byte[]"))
        eeprom.Columns.Add("Address", System.Type.GetType("System.UInt32"))
        eeprom.Columns.Add("Data", System.Type.GetType("System.Byte[]"))
        Uploadactive = False
    End Sub
    ''' <summary>
    ''' Returns 0xFE whatever the arguments.
    ''' </summary>
    Overrides Function getDatabaseType(ByVal ParamArray cmd2() As Byte) As Integer
        Return &HFE
    End Function
    Overrides Function getDatabasenumber(ByVal ParamArray cmd2() As Byte) As UInt32
        ' A single byte gives 0xFF; any other count falls through to the default value 0.
        If cmd2.Count = 1 Then
            Return &HFF
        End If
    End Function

    Overrides Function getDatabasetext(ByVal ParamArray cmd2() As Byte) As String
        Throw New Exception("Not Implemented")
    End Function
    Overrides Sub setDatabasetext(ByVal length As Byte, ByVal text As String, ByVal ParamArray cmd2() As Byte)
        Throw New Exception("Not Implemented")
    End Sub
    Overrides Sub setDatabasenumber(ByVal length As Byte, ByVal number As UInt16, ByVal ParamArray cmd2() As Byte)
        Throw New Exception("Not Implemented")
    End Sub
    Public UploadFlash As Boolean
    Public FlashTimeout As UInt16
    Public Uploadactive As Boolean
    Public currentblock As Integer
    Public Shared currentuploadnode As Byte

    Const FLASHPACKETSIZE As Byte = 64
    Private lastEErx As Int16

    Public Delegate Sub del()

End Class

''' <summary>
''' Holds the read, write and verification state of one device property; process_packet updates it
''' and then republishes it.
''' </summary>
Public Class Sector_property
    Public readval As Byte
    Public writeval As Byte
    Public writeresp As Byte
    Public errorval As Integer
    Public wrflag As Boolean
    Public changecount As Integer

    Public Overrides Function ToString() As String
        ' The fields are joined as read:write:response, then the error count and change count, so
        ' 10, 12, 12, 1, 3 gives "10:12:12E1XC3".
        Return readval.ToString + ":" + writeval.ToString + ":" + writeresp.ToString + "E" + errorval.ToString + "XC" + changecount.ToString
    End Function

End Class
