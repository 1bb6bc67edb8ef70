Imports System.Reflection
Imports System.Runtime

''' <summary>
''' A single instance bridges the stack callbacks and NetworkLayer to client events, and it tracks
''' this client's own bus address.
''' </summary>
Public Class NetworkInteraction ' SINGLETON
  Dim Tran As LumaCANTranslate
  Dim cnvBinary As New ToBinary
  Protected Channel As Integer = 0

  Private AddressFromVal As New LumacanDeviceAddress
  ''' <summary>
  ''' This flag is written from a stack callback and read after the wait in CanSetAddressFrom.
  ''' </summary>
  Private ISDupAddres As Boolean = False

  Private Shared objSingle As NetworkInteraction
  Private tracking As Integer = 0
  Private Inputbuffer As New Queue
  Public Shared networkCount As Integer = 0
  Shared lastreturn As Object
  Private MemoryAction As String
  Friend count As Integer = 0
  Private workingonsort As Boolean = False
  Friend mincount As Integer = 0
  Private starttime As Date
  Friend logarea As Integer
  Friend CanSubnet As Integer
  Friend LognodeID As Integer

  Private LastTime As LumaCAN_API_SystemDateResponse_ParamTypes_tag = Nothing
  ' simple lock for synchronization of the time and date events
  Private timelock As New Object
  ' UI temp data set of all devices on the bus.
  Public tblBus As New DataTable
  Public tblBusArea As New DataTable
  Public tblBusZone As New DataTable
  Public tblAreaDevRel As New DataTable
  Public tblOcc As New DataTable
  Public tblBallast As New DataTable
  Public tblUnkownDevice As New DataTable

  Public tblDeviceTypes As New DataTable("DevType")
  Public tblSwitch As New DataTable
  Public tblPhotoIR As New DataTable
  Public tblLVOSCPH As New DataTable
  Public objlock As New Object
  Public tblDatalog As New DataTable
  ''' <summary>
  ''' This field is initialised before the constructor body runs, and the constructor then attaches
  ''' its handlers to this shared NetworkLayer.
  ''' </summary>
  Friend netLayer As NetworkLayer = NetworkLayer.GetObject()
  Private locksectorcommands As Boolean = False
  Private Shared dequeueCount As Integer

  ''' <summary>
  ''' Event triggered when a node sends a request for a config item that does
  ''' not actually trigger data to be refreshed or changed in the node but
  ''' only result in the display of the item on the GUI (scrolled through on
  ''' the GUI). On receiving a trigger event, the interfacing class (what
  ''' is accepting the event) should then make the appropriate requests to
  ''' the nodes on the bus using the node Id specified in the event args,
  ''' for the new data.
  ''' </summary>
  ''' <param name="TBLUpdated">Table name on which event was triggered</param>
  ''' <remarks>Translated from message type 0x041A (Trigger Request)</remarks>
  Public Event Trigger(ByVal TBLUpdated As String)

  Public Event logupdated(ByVal BusID As Integer)
  ''' <summary>
  ''' Lumican stack error event
  ''' </summary>
  ''' <param name="MsgDesc">Error message description.</param>
  ''' <param name="ErrorCode">Negative error codes, zero if undefined.</param>
  ''' <remarks>Translated from Stack error return types</remarks>
  Public Event StackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
    ''' <summary>
    ''' Lumican warning event.  These are intended to raise interesting behaviors
    ''' like when undefined responses are received from a node. Client can choose
    ''' to treat these events as errors or otherwise.
    ''' </summary>
    ''' <param name="WarningMessage"></param>
    ''' <remarks>None!</remarks>
  Public Event LumicanWarning(ByVal WarningMessage As String)

  ''' <summary>
  ''' Peek Event, with Unique Request ID
  ''' </summary>
  ''' <param name="ID">Unique ID to identify events.</param>
  ''' <param name="MSGReply">Byte Array</param>
  ''' <remarks>Translated from LumaCAN_SYSTEM_TEMP_DEVICE_PEEK_REPLY(&H3E0)</remarks>
  Public Event Peek(ByVal ID As Integer, ByVal MSGReply() As Byte)


  ''' <summary>
  ''' Event triggered when a TimeBroadcast message is received on the bus
  ''' </summary>
  ''' <param name="timeval">Lumacan_Time_Struct: time value</param>
  ''' <remarks>Translated from message type 0x0409 (TimeBroadcast)</remarks>
  Public Event TimeBroadcasted(ByVal timeval As LumaCAN_API_SystemTimeResponse_ParamTypes_tag)


  ''' <summary>
  ''' Event triggered when a DateBroadcast message is received on the bus.
  ''' </summary>
  ''' <param name="dateval">Lumacan_Date_Struct: date = date value 
  ''' daylightsavings = Daylight Savings DateTime Flag</param>
  ''' <remarks>Translated from message type 0x0408 (DateBroadcast)</remarks>
  Public Event DateBroadcasted(ByVal dateval As LumaCAN_API_SystemDateResponse_ParamTypes_tag)


  ''' <summary>
  ''' Event triggered when a ChannelLevelStatus message is received, 
  ''' indicating the status of a specific channel.
  ''' </summary>
  ''' <param name="channelNumber">Channel Number to be set</param>
  ''' <param name="level">Value of items on level (dimmer, bulb) between 0-255
  ''' </param>
  ''' <remarks>translated from message type 0x0401 (Channel Level Status)</remarks>
  Public Event ChannelLevelChanged(ByVal channelNumber As Integer, _
      ByVal level As Integer)

  ''' <summary>
  ''' Event triggered when a NodeId response message is received on the bus.
  ''' </summary>
  ''' <param name="nodeId">Source NodeId who replied to the request.</param>
  ''' <param name="type">Type of the node.</param>
  ''' <param name="subType">Subtype of the node.</param>
  ''' <param name="majorVersion">Major version of firmware.</param>
  ''' <param name="minorVersion">Minor version of firmware.</param>
  ''' <param name="maintenanceVersion">Maintenance version of firmware.</param>
  ''' <remarks></remarks>
  Public Event NodeReplied(ByVal subnet As Integer, ByVal nodeId As Integer, _
  ByVal type As Integer, ByVal subType As Integer, ByVal majorVersion As Integer, _
  ByVal minorVersion As Integer, ByVal maintenanceVersion As Integer, _
    ByVal runningAppCode As Integer)


  ' Default Contstructor
  Protected Sub New()
    Try
      ' Socket Events
      AddHandler netLayer.StackError, AddressOf ErrorTrigger

      'Stack Events
      AddHandler netLayer.LumicanWarning, AddressOf SendLumicanWarning
      AddHandler netLayer.Peek, AddressOf SendPeek

      ' Stack Unsolicited Message Events
      AddHandler ManagedLumaCANWrapper.LumaCANStackEngine.GetObj().LumaCAN_API_CB_ReceiveNodeIdQueryEvent, _
        AddressOf ReceiveNodeIdQuery
      AddHandler ManagedLumaCANWrapper.LumaCANStackEngine.GetObj().LumaCAN_API_CB_ReceiveNodeIdResponseEvent, _
        AddressOf ReceiveNodeIdResponseNative
      AddHandler ManagedLumaCANWrapper.LumaCANStackEngine.GetObj().ExposedLumaCAN_API_CB_ChannelStatusResponseEvent, _
        AddressOf ReceiveChannelLevelStatus
      AddHandler ManagedLumaCANWrapper.LumaCANStackEngine.GetObj().LumaCAN_API_CB_ReceiveTimeResponseEvent, _
        AddressOf ReceiveTimeResponse
      AddHandler ManagedLumaCANWrapper.LumaCANStackEngine.GetObj().LumaCAN_API_CB_ReceiveDateResponseEvent, _
        AddressOf ReceiveDateResponse

      ' clntType must be set before the instance is created, because it decides here which tables
      ' are built. For SectornetPCApplication an exception is thrown and caught below. In that
      ' case the stack handlers above stay attached and the LastTime setup is skipped.
      SetupSharedDataTables()

      LastTime.month = 255 ' set to invalid month
    Catch e As Exception ' Catch err from constructor so we can print it
      RaiseEvent StackError("Error in NetworkInteraction constructor: " + e.ToString(), 0)
    End Try
  End Sub

  Friend Sub ErrorTrigger(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
    ' Only SectornetPCApplication clients turn FlashWorking rows into FlashFailed when error -95
    ' arrives. All other errors are only passed on.
    If (clntType = ClientType.SectornetPCApplication) Then
      If ErrorCode = -95 Then 'peer not responding
        Dim dv As New DataView
        ' tblBus is changed under objlock. Any other code that writes tblBus must take the same
        ' lock. The rows are already updated before StackError is raised.
        SyncLock objlock
          dv.Table = tblBus
          If dv.Count > 0 Then
            For x As Integer = 0 To dv.Count - 1
              ' A DBNull value cannot be compared with a String, so empty ActionStatus cells are
              ' skipped.
              If Not IsDBNull(dv.Item(x).Item("ActionStatus")) Then
                If dv.Item(x).Item("ActionStatus") = "FlashWorking" Then
                  dv.Item(x).Item("ActionStatus") = "FlashFailed"
                End If
              End If
            Next
          End If
        End SyncLock
      End If

    End If
    Console.WriteLine("Network Interaction raising stack error bubbled up: " + MsgDesc)
    RaiseEvent StackError(MsgDesc, ErrorCode)

  End Sub

  Friend Sub SendPeek(ByVal ID As Integer, ByVal MSGReply() As Byte)
    RaiseEvent Peek(ID, MSGReply)
  End Sub
  Friend Sub SendLumicanWarning(ByVal Warning As String)
    RaiseEvent LumicanWarning(Warning)
  End Sub
  ''' <summary>
  ''' Lock on setting of this property will disable all operations
  ''' that can send commands to the GUI.  This is useful for locking the
  ''' GUI from sending query messages to the network when a must-respond message
  ''' is being commanded from the Service menu. For example.
  ''' </summary>
  ''' <value>True for lock active, false if not</value>
  ''' <remarks></remarks>
  Public Overridable Property LockSectorNetCommands() As Boolean
    Get
      Return locksectorcommands
    End Get
    Set(ByVal value As Boolean)
      ' Only the discovery and query methods check this flag. NodeLocate, ChannelStatusQuery,
      ' ChannelFade, ChannelRelinquish and the time broadcasts still send while it is set.
      locksectorcommands = value
    End Set
  End Property
  ''' <summary>
  ''' This value is read by the constructor, ErrorTrigger and IOTypeReply, so changing it later
  ''' affects only error handling and replies.
  ''' </summary>
  Friend Shared clntType As ClientType = ClientType.UseDefault
  Private Shared clientMajorVer As Integer = 1
  Private Shared clientMinorVer As Integer = 0
  Private Shared clientMaintVer As Integer = 0
  Public Shared Property SG_StackMajorVersion() As Integer
    Get
      Return clientMajorVer
    End Get
    Set(ByVal value As Integer)
      clientMajorVer = value
    End Set
  End Property
  Public Shared Property SG_StackMinorVersion() As Integer
    Get
      Return clientMinorVer
    End Get
    Set(ByVal value As Integer)
      clientMinorVer = value
    End Set
  End Property
  Public Shared Property SG_StackMaintVersion() As Integer
    Get
      Return clientMaintVer
    End Get
    Set(ByVal value As Integer)
      clientMaintVer = value
    End Set
  End Property

  Private Shared PhysicalLayerString As String = PhysicalLayerTypes.UseDefault.ToString
  Public Shared Property PhysicalLayer() As String
    Get
      Return PhysicalLayerString
    End Get
    Set(ByVal value As String)
      PhysicalLayerString = value
    End Set
  End Property

  Public Property setstarttime() As DateTime
    Get
      Return starttime
    End Get
    Set(ByVal value As DateTime)
      starttime = value
    End Set
  End Property

  Public Property setMemoryAction() As String
    Get
      Return MemoryAction
    End Get
    Set(ByVal value As String)
      MemoryAction = value
    End Set
  End Property

  Public Property AddressFrom() As LumacanDeviceAddress
    Get
      Return AddressFromVal
    End Get
    Set(ByVal value As LumacanDeviceAddress)
      AddressFromVal = value
      ' Setting this property moves the stack's own address immediately, with no duplicate check.
      ' Use CanSetAddressFrom when a check is needed.
      netLayer.SetAddress(AddressFromVal.NodeId, _
                          AddressFromVal.Subnet)
    End Set
  End Property

  <Obsolete("Use AddressFrom property")> _
  Public ReadOnly Property setPCAddress()
    Get
      Return AddressFrom
    End Get
  End Property

  Protected Property setlogSubnet() As Integer
    Get
      Return CanSubnet
    End Get
    Set(ByVal value As Integer)
      CanSubnet = value
    End Set
  End Property

  Friend Property setlognodeID() As Integer
    Get
      Return LognodeID
    End Get
    Set(ByVal value As Integer)
      LognodeID = value
    End Set
  End Property

  Friend Property setlogarea() As Integer
    Get
      Return logarea
    End Get
    Set(ByVal value As Integer)
      logarea = value
    End Set
  End Property

  Friend Property setlogcnt() As Integer
    Get
      Return count
    End Get
    Set(ByVal value As Integer)
      count = value
    End Set
  End Property

  Friend Property setmincnt() As Integer
    Get
      Return mincount
    End Get
    Set(ByVal value As Integer)
      mincount = value
    End Set
  End Property

  Friend Property swetstarttime() As DateTime
    Get
      Return starttime
    End Get
    Set(ByVal value As DateTime)
      starttime = value
    End Set
  End Property

  Public Shared turnOffNetworkAcks As Boolean = False

  Public Function CanSetAddressFrom(ByVal AddressFrom As LumacanDeviceAddress) As Boolean
    Try
      ' This flag is cleared before the query, so a duplicate found on an earlier attempt does not
      ' carry over. It is set to True by ReceiveNodeIdResponseNative on the stack callback thread.
      ISDupAddres = False
      ' The new address is kept even when a duplicate is then detected. A False result does not
      ' restore the previous address.
      AddressFromVal = AddressFrom
      netLayer.SetAddress(AddressFromVal.NodeId, AddressFromVal.Subnet)
      ' While LockSectorNetCommands is set, no query is sent, so nothing can flag a duplicate and
      ' the function returns True.
      DAllBusDevices(AddressFrom)
      ' The calling thread is blocked for 1.5 s while it waits for replies. Replies that arrive
      ' after the wait do not affect the result.
      System.Threading.Thread.Sleep(1500)

      If ISDupAddres = False Then
        Return True
      Else
        Return False
      End If
    Catch e As Exception
      RaiseEvent StackError("ErrorInCanSetAddressFrom: " & e.ToString, 0)
      Return False
    End Try
  End Function

#Region "Functions Datalog"

  Public Sub SysTimeBroadcast()
    ' This overload always reports daylight saving as inactive and uses the local clock of this
    ' machine.
    SysTimeBroadcast(False, DateTime.Now)
  End Sub


  ''' <summary>
  ''' Makes lumacan call to trigger a time and date broadcast message.  The 
  ''' time broadcast message is used to set the real time clock registers on 
  ''' all devices on the bus.
  ''' </summary>
  ''' <param name="IsDaylightSavingsActive">True if Daylight savings is 
  ''' currently active.</param>
  ''' <param name="Time">Current local time of the timezone in which timer 
  ''' devices are required to change state.  
  ''' For most American timing operations, this will be local time of the US
  ''' Pacifc, mountain, central or eastern timezones at a two digit precision 
  ''' (100th of a second)
  ''' </param>
  ''' <remarks>Translated from LumaCAN_API_System_Date_BroadcastMsg
  ''' LumaCAN_API_System_Time_BroadcastMsg</remarks>
  Public Sub SysTimeBroadcast(ByVal IsDaylightSavingsActive As Boolean, _
    ByVal Time As Date)
    netLayer.Timedaybroadcast(IsDaylightSavingsActive, Time)
  End Sub
  ''' <summary>
  ''' Makes Lumacan call to obtain all devices on the given subnet.
  ''' </summary>
  ''' <param name="Subnet">Subnet id for whom to search for devices.</param>
  ''' <param name="UniqueMessageID">Guid for this trasaction.  Not yet active.</param>
  ''' <remarks>Translated from LumaCAN_API_System_NodeIDQuery_Msg</remarks>
  Public Sub DiscoverSubnetDevices(ByVal Subnet As Integer, _
       ByVal UniqueMessageId As Guid, _
       Optional ByVal MSGCastType As LumaCANTranslate.MsgTypes = LumaCANTranslate.MsgTypes.ReplyExpected)
    If LockSectorNetCommands Then
      Return
    End If

    Dim query_info As New LumaCanAddress
    query_info.Subnet = Subnet
    query_info.NodeId = 255

    IOTypeQuery(query_info, MSGCastType)
  End Sub

  ''' <summary>
  ''' Make lumacan call to discover a single device on the given subnet.  Addresses 
  ''' subnets from 0.
  ''' </summary>
  ''' <param name="Subnet">Lumacan device subnet address to be discovered</param>
  ''' <param name="NodeId">Node Id of device to look for.</param>
  ''' <param name="UniqueMessageId">GUID for this transaction.  Not yet active.</param>
  ''' <remarks>Translated from LumaCAN_Sytem_API_NodeIDReply_Msg</remarks>
  Public Sub DiscoverSubnetDevice(ByVal Subnet As Integer, _
      ByVal NodeId As Integer, _
      ByVal UniqueMessageId As Guid, _
      Optional ByVal MSGCastType As LumaCANTranslate.MsgTypes = LumaCANTranslate.MsgTypes.Noreply)
    If LockSectorNetCommands Then
      Return
    End If
    Dim query_info As New LumaCanAddress
    query_info.Subnet = Subnet
    query_info.NodeId = NodeId

    IOTypeQuery(query_info, LumaCANTranslate.MsgTypes.ReplyExpected)
  End Sub
  ''' <summary>
  ''' Turns on/off a node that supports locate mode
  ''' </summary>
  ''' <param name="DestinationAddress">Target of command</param>
  ''' <param name="DeviceNumber">CTR device service, 1=device 1, 2=device 2, etc
  ''' </param>
  ''' <param name="Enable">True for active, False for not.</param>
  ''' <remarks>Translated from LumaCAN_CTR_Locate_Mode_Command.</remarks>
  Public Sub NodeLocate(ByVal DestinationAddress As LumaCanAddress, _
      ByVal DeviceNumber As Integer, _
      ByVal Enable As Boolean)
    netLayer.NodeLocate(DestinationAddress, DeviceNumber, Enable)
  End Sub
  ''' <summary>
  ''' Makes LumaCAN call to discover the lumacan devices on the given subnet.
  ''' </summary>
  ''' <param name="DestinationAddress">Subnet and (optional) NodeId for this 
  ''' query. NodeID is used only by normal (not broadcast) messages.</param>
  ''' <remarks>Translated from LumaCAN_2.1_LC0_2.0_IO_Node_ID_Query_Msg
  ''' Returns all devices on the bus.</remarks>
  Public Sub DAllBusDevices(ByVal DestinationAddress As LumaCanAddress)
    If LockSectorNetCommands Then
      Return
    End If

    netLayer.NodeIDQuery(DestinationAddress.Subnet, DestinationAddress.NodeId, LumaCANTranslate.MsgTypes.ReplyExpected)
  End Sub
  ''' <summary>
  ''' Makes LumaCAN call to discover the lumacan devices on the given subnet.
  ''' </summary>
  ''' <param name="DestinationSubnet">Subnet and (optional) NodeId for this 
  ''' query. NodeID is used only by normal (not broadcast) messages.</param>
  ''' <remarks> LumaCAN_2.x_LCO_API_Node_ID_Reply_Msg
  ''' </remarks>
  Public Sub DAllDevicesonOneSubnet(ByVal DestinationSubnet As LumaCanAddress)
    If LockSectorNetCommands Then
      Return
    End If

    netLayer.NodeIDQuery(DestinationSubnet.Subnet, DestinationSubnet.NodeId, LumaCANTranslate.MsgTypes.Noreply)
  End Sub
  ''' <summary>
  ''' Obtain the TypeId and subtype for the specified address.
  ''' </summary>
  ''' <param name="DestinationAddress">Address to query for type id.</param>
  ''' <param name="UniqueMessageId">GUID for this transaction.  Not yet active.
  ''' </param>
  ''' <remarks>Translated from LumaCAN_2.x_LC0_2.0_IO_Node_ID_Query_Msg.  </remarks>
  Public Sub TypeQuery(ByVal DestinationAddress As LumaCanAddress, _
          ByVal UniqueMessageId As Guid, _
          Optional ByVal MSGCastType As LumaCANTranslate.MsgTypes = LumaCANTranslate.MsgTypes.Noreply)
    If LockSectorNetCommands Then
      Return
    End If
    IOTypeQuery(DestinationAddress, LumaCANTranslate.MsgTypes.ReplyExpected)
  End Sub
  ''' <summary>
  ''' Obtains the status of the given dimmer channel.
  ''' </summary>
  ''' <param name="Channels">Channels to get status of.</param>
  ''' <remarks>Translated from LumaCAN_2.x_LC0_2.0_Channel_Level_Status_Query_Msg</remarks>
  Public Sub ChannelStatusQuery(ByVal Channels As List(Of Short))
    netLayer.ChannelStatusQuery(Channels.ToArray)
  End Sub

  ''' <summary>
  ''' Adjusts the level of the given dimmer channel.
  ''' </summary>
  ''' <param name="FadeTime">Fade time to fade to level</param>
  ''' <param name="ChannelLevels">Set of channels and their levels to set.</param>
  ''' <remarks>Translated from LumaCAN_2.x_LC0_2.0_Channel_Level_Control_Msg</remarks>
  Public Sub ChannelFade(ByVal FadePriority As LumaCANTranslate.FadePriority,
                          ByVal FadeTime As Integer,
      ByVal ChannelLevels As List(Of LumaCANTranslate.ChannelLevel))
    Dim firstByte As Byte
    Dim secondByte As Byte

    GetChannelFadePriorityAndTimeBytes(FadePriority, FadeTime, firstByte, secondByte)

    ' Only the first entry of ChannelLevels is sent. An empty list throws
    ' ArgumentOutOfRangeException.
    netLayer.ChannelFade(firstByte >> 4, (firstByte And &HF) << 8 Or secondByte, ChannelLevels.Item(0).Channel, ChannelLevels.Item(0).Level, LumaCANTranslate.MsgTypes.Noreply)

  End Sub

  Public Sub ChannelRelinquish(ByVal FadePriority As LumaCANTranslate.FadePriority, _
                               ByVal FadeTime As Integer, _
                               ByVal ChannelNumber As Integer)

    netLayer.ChannelRelinquish(FadePriority, FadeTime, ChannelNumber, LumaCANTranslate.MsgTypes.Noreply)

  End Sub

  Private Sub GetChannelFadePriorityAndTimeBytes(ByVal FadePriority As LumaCANTranslate.FadePriority, _
                                                 ByVal FadeTime As Integer,
                                                 ByRef firstByte As Byte, _
                                                 ByRef secondByte As Byte)
    Dim firstByteString As String
    Dim secondByteString As String

    ' Priority is shifted above the low 12 bits and FadeTime fills those 12 bits, so FadeTime must
    ' stay within 0-4095 and the priority within 4 bits to keep the result in 16 bits. For
    ' example, priority 2 with fade time 100 gives (2 << 12) Or 100 = 8292 = &H2064, so firstByte
    ' is &H20 (32) and secondByte is &H64 (100).
    Dim fadePriorityBytesAndFadeTime As Integer = ((FadePriority << 12) Or _
                                                    FadeTime)
    Dim timeFadeLevelTogetherBinaryString As String = _
      Convert.ToString(fadePriorityBytesAndFadeTime, 2)
    ' A combined value of zero sets both bytes to zero directly.
    If fadePriorityBytesAndFadeTime = 0 Then
      firstByteString = "0"
      secondByteString = "0"
    Else
      ' Padding to 16 digits puts the high byte in the first 8 characters. Without it, 100 would
      ' become "1100100" and the split would be wrong.
      If timeFadeLevelTogetherBinaryString.Length < 16 Then
        timeFadeLevelTogetherBinaryString = timeFadeLevelTogetherBinaryString.PadLeft(16, "0")
      End If
      firstByteString = timeFadeLevelTogetherBinaryString.Substring(0, 8)
      secondByteString = timeFadeLevelTogetherBinaryString.Substring(8)
    End If

    ' Each string holds at most 8 binary digits while the combined value fits in 16 bits, so each
    ' result lies in 0-255 and fits the Byte.
    firstByte = Convert.ToInt32(firstByteString, 2)
    secondByte = Convert.ToInt32(secondByteString, 2)

  End Sub


  ''' <summary>
  ''' Function to Recieve NodeId Response
  ''' </summary>
  ''' <param name="control">ObvavanCAN_ApplicationCallbacks__tag The control pointer provided to the application when the stack makes the callback.</param>
  ''' <param name="Param">LumaCAN_API_NodeIdResponse_ParamTypes_tag A pointer to data structure containing the parameter for this callback.  The data structure will be defined for each API callback below.   This parameter is allowed to be null it is reserved soley for future use</param>
  ''' <returns>Status of non-zero if kill the connection</returns>
  ''' <remarks>Triggers Event to pass the result back up the service layer.</remarks>
  Private Function ReceiveNodeIdResponseNative(ByRef control As ObvavanCAN_ApplicationCallbackTypes_tag, _
      ByRef Param As LumaCAN_API_NodeIdResponse_ParamTypes_tag) As Integer

    ' A reply whose source subnet and node match our own address means another node holds that
    ' address. The reply is still forwarded through NodeReplied below.
    If AddressFrom.NodeId = control.Address.D8.SourceNode And _
  AddressFrom.Subnet = control.Address.D8.SourceSubnet Then
      ISDupAddres = True
      RaiseEvent StackError("Duplicate LumaCan Address Detected at:" & AddressFrom.Subnet & ":" & AddressFrom.NodeId, 0)
    End If

    Dim sndnodeId As Integer = control.Address.D8.SourceNode
    Dim type As Integer = Param.type
    Dim subtype As Integer = Param.subtype
    Dim majorVersion As Byte = Param.firmwareReleaseMajor
    Dim minorVersion As Byte = Param.firmwareReleaseMinor
    Dim maintVersion As Byte = Param.firmwareReleaseMaintenance
    Dim runningAppCode As Byte = Param.runningAppCode
    RaiseEvent NodeReplied(control.Address.D8.SourceSubnet, sndnodeId, type, subtype, majorVersion, minorVersion, maintVersion, runningAppCode)
    ' Returning 0 keeps the stack connection open, because a non-zero status closes it.
    Return 0
  End Function


  ''' <summary>
  ''' Function to Receive NodeId Query
  ''' </summary>
  ''' <param name="control">ObvavanCAN_ApplicationCallbacks__tag The control pointer provided to the application when the stack makes the callback.</param>
  ''' <param name="Param">LumaCAN_API_NodeIdRequest_ParamTypes_tag A pointer to data structure containing the parameter for this callback.  The data structure will be defined for each API callback below.   This parameter is allowed to be null it is reserved soley for future use</param>
  ''' <returns>Status of non-zero if kill the connection</returns>
  ''' <remarks>Replies with the configured nodeid</remarks>
  Private Function ReceiveNodeIdQuery(ByRef control As ObvavanCAN_ApplicationCallbackTypes_tag, _
      ByRef Param As LumaCAN_API_NodeIdRequest_ParamTypes_tag) As Integer

    ' The sender gets our client class and stack version. There is no Return statement, so the
    ' function gives the Integer default of 0 and the connection stays open.
    IOTypeReply(control.Address.D8.SourceSubnet, control.Address.D8.SourceNode)

  End Function

  Private Function ReceiveChannelLevelStatus(ByRef control As ObvavanCAN_ApplicationCallbackTypes_tag, _
      ByRef Param As ManagedLumaCANWrapper.ExposedLumaCAN_API_SendChannelStatusResponseType) As Integer
    Dim current As DimmerLevelPairType_tag
    ' One ChannelLevelChanged event is raised for each dimmer/level pair, in the order the list
    ' holds them.
    For Each current In Param.channelList
      RaiseEvent ChannelLevelChanged(current.dimmer, current.currentLevel)
    Next
  End Function


  Private Function ReceiveTimeResponse(ByRef ControlPtr As ObvavanCAN_ApplicationCallbackTypes_tag, _
      ByRef paramPtr As LumaCAN_API_SystemTimeResponse_ParamTypes_tag) As Integer
    ' Time and date events share timelock, so their handlers never run at the same time. A slow
    ' TimeBroadcasted handler also delays DateBroadcasted.
    SyncLock timelock
      RaiseEvent TimeBroadcasted(paramPtr)
    End SyncLock
  End Function

  Private Function ReceiveDateResponse(ByRef ControlPtr As ObvavanCAN_ApplicationCallbackTypes_tag, _
      ByRef paramPtr As LumaCAN_API_SystemDateResponse_ParamTypes_tag) As Integer
    SyncLock timelock
      RaiseEvent DateBroadcasted(paramPtr)
    End SyncLock
  End Function

#End Region
#Region "Private Methods"


  ''' <summary>
  ''' Without an explicit cast type, the query expects replies.
  ''' </summary>
  Private Sub IOTypeQuery( _
                         ByVal DestinationAddress As LumaCanAddress, _
                         Optional ByVal MSGCastType As LumaCANTranslate.MsgTypes = LumaCANTranslate.MsgTypes.ReplyExpected)
    netLayer.NodeIDQuery(DestinationAddress.Subnet, DestinationAddress.NodeId, MSGCastType)
  End Sub

  Private Sub IOTypeReply(ByVal BCSubNet As Integer, _
                          ByVal NodeID As Integer, _
                          Optional ByVal MasterHigh As Integer = 0, _
                          Optional ByVal MasterLow As Integer = 0)
    Dim clntClass As Integer

    ' Client types not listed here leave clntClass at 0, which is the same value
    ' SectornetPCApplication uses.
    Select Case clntType 'interpret a supplier's told us who they are, into Sectornet's data format.
      Case ClientType.GreenHDUApplication
        clntClass = 1
      Case ClientType.GreenPhoneHome
        clntClass = 2
      Case ClientType.SectornetPCApplication
        clntClass = 0
    End Select

    ' The version fields come from the SG_Stack*Version properties. Set those before the stack
    ' starts answering queries.
    netLayer.NodeIDReply(BCSubNet, NodeID, 7, clntClass, MasterHigh, _
                         MasterLow, clientMajorVer, clientMinorVer, clientMaintVer)


  End Sub

#End Region

#Region "singleton"

  Private Sub SetupSharedDataTables()
    Select Case NetworkInteraction.clntType
      Case ClientType.SectornetPCApplication
        Throw New Exception("Not Implemented LC3")
      Case Else
        SetuptblUnkown()

    End Select

  End Sub

#Region "setup Unknown table"
  Private Sub SetuptblUnkown()

    ' Columns added by name only are String columns. Adding them a second time would throw, so
    ' this must run only once per instance.
    tblUnkownDevice.Columns.Add("ParentBC")
    tblUnkownDevice.Columns.Add("Index")
    tblUnkownDevice.Columns.Add("LALow")
    tblUnkownDevice.Columns.Add("LAMid")
    tblUnkownDevice.Columns.Add("LAHigh")
    tblUnkownDevice.Columns.Add("SH")
    tblUnkownDevice.Columns.Add("DeviceType")
    tblUnkownDevice.Columns.Add("SectorErrorCNT")

  End Sub

#End Region
  Private Shared IsCreated As Boolean = False

  ''' <summary>
  ''' The one instance; the first call sets the physical layer, client type and version it runs with.
  ''' </summary>
  Public Shared Function GetObject(ByVal PhysLayer As String, ByVal Client As ClientType, _
                                   ByVal MajorVer As Integer, ByVal MinorVer As Integer, ByVal MaintVer As Integer) As NetworkInteraction
    If IsCreated = False Then
      IsCreated = True
      PhysicalLayer = PhysLayer
      clntType = Client
      clientMajorVer = MajorVer
      clientMinorVer = MinorVer
      clientMaintVer = MaintVer
      objSingle = New NetworkInteraction
    End If
    Return objSingle
  End Function

  Public Sub Destroy()
    If IsCreated = True Then
      IsCreated = False
      objSingle.Finalize()
    End If
  End Sub
  Public Sub Finalizing()
    MyBase.Finalize()
  End Sub

#End Region

End Class
