' Acts as a single shared network layer over the CAN stack engine. It builds addressed packets for
' node identification, node locate, time and date broadcast, channel fade, relinquish and status,
' and property query and write, and passes each one to the engine. Message collections handed in
' by ProcessIncomingMessage are queued and later raised one by one as MessageDequeued from a timer
' callback, so subscribers run on a thread-pool thread, not the caller's. Errors from the engine
' and the subnet collection come back out as this class's StackError, and peeks from the physical
' interface come out as Peek. PropertyWriteSync blocks, retrying a synchronous write and returning
' the addresses that never acknowledged.
Imports System.Threading
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.OleDb
Imports ManagedLumaCANWrapper
Imports System.Runtime.InteropServices

''' <summary>
''' The constructor is Protected, so callers obtain the one shared instance through GetObject.
''' </summary>
Friend Class NetworkLayer
    Inherits LumaCANTranslate

    Public MSTran As LumaCANTranslate
    Private DTDevices As New DataTable
    Private Eventtracker As Integer = 0
    ''' <summary>
    ''' Iscreated and objSingle are Shared, so every GetObject call in the process sees the same
    ''' flag and instance.
    ''' </summary>
    Private Shared Iscreated As Boolean = False
    Private Shared tracker As Integer = 0
    Private Shared cs As New CRC4.clsCRC4
    Private Shared objSingle As NetworkLayer
    Private tracer As Integer = 0
    Private LC3if As ManagedLumaCANWrapper.LumaCANStackEngine
    Private objsrecord As New clsSRecordFile
    Private Localobjsrecord As New clsSRecordFile
    Private MemoryLock As Boolean = False
    ''' <summary>
    ''' Fetched once when the instance is created; the constructor forwards its
    ''' SubnetCollectionStackError to this class's StackError.
    ''' </summary>
    Private objSubnets As DataLinkLayerCollection = DataLinkLayerCollection.GetObject
    Private Property SG_respondercnt() As Integer
        Get
            Return respondercnt
        End Get
        Set(ByVal value As Integer)
            respondercnt = value
        End Set
    End Property

    Private respondercnt As Integer = 0
    Private lockObjectForFlashing As New Object
    Friend Channel As Integer
    Friend Shared SectornetAct As Integer
    Public Shared FlashSleepWait As Integer = 0
    Public Shared FlashWorking As Boolean = False
    Public Shared FlashLastBlock As Boolean = False

    ''' <summary>
    ''' Created disabled in the constructor, armed by ProcessIncomingMessage and disarmed again by
    ''' DequeueMessages once the queue is empty.
    ''' </summary>
    Private WithEvents dequeueTimer As Threading.Timer
    ''' <summary>
    ''' The queue also serves as the lock object, so the enqueue, the drain and the changes to the
    ''' timer and flag never interleave.
    ''' </summary>
    Dim IncomingMessagesBuffer As New Queue
    ''' <summary>
    ''' True while the timer is armed, so that later enqueues don't call Change again and push back
    ''' the pending 25 ms callback.
    ''' </summary>
    Dim MessageDequeueWorking As Boolean = False
    Dim killthread As Boolean = False
    Private Shared dequeueCount As Integer


    ''' <summary>
    ''' The engine is fetched before anything is attached to it: its StackError is forwarded, its
    ''' interface is set, and then Peek and the subnet errors are hooked. A failure is raised as
    ''' StackError instead of being thrown to GetObject.
    ''' </summary>
    Protected Sub New()
        Try
            objsrecord = Nothing
            Localobjsrecord = Nothing

            LC3if = ManagedLumaCANWrapper.LumaCANStackEngine.GetObj()
            AddHandler LC3if.StackError, AddressOf MSGTypeErrorTrigger
            LC3if.SetInterface(PhysicalLayer.Kvaser.GetObject())
            AddHandler PhysicalLayer.Kvaser.GetObject().Peek, AddressOf SendPeek
            ' Due time and period are both Infinite, so no callback fires until
            ' ProcessIncomingMessage calls Change.
            dequeueTimer = New Threading.Timer(AddressOf DequeueMessages, Nothing, Timeout.Infinite, Timeout.Infinite)
            AddHandler objSubnets.SubnetCollectionStackError, AddressOf MSGTypeErrorTrigger

        Catch ex As Exception
            RaiseEvent StackError("Error in NetworkLayer constructor: " & ex.ToString, 0)
        End Try
    End Sub
    ''' <summary>
    ''' The first call sets the flag and builds the instance. Every later call returns that same
    ''' object.
    ''' </summary>
    Public Shared Function GetObject() As NetworkLayer
        If Iscreated = False Then
            Iscreated = True
            objSingle = New NetworkLayer
        End If
        Return objSingle
    End Function

    Public Event MessageDequeued(ByVal Message As Object)
    Friend Event StackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
    Friend Event LumicanWarning(ByVal WarningMessage As String)
    Friend Event TimeBroadcasted(ByVal TimeVal As LumaCAN_API_SystemTimeResponse_ParamTypes_tag)
    Friend Event DateBroadcasted(ByVal DateVal As LumaCAN_API_SystemDateResponse_ParamTypes_tag)
    Friend Event Peek(ByVal ID As Integer, ByVal MSGReply() As Byte)

    Public Sub SetAddress(ByVal NodeID As Byte, ByVal Subnet As Byte)
        ' The engine's third SetAddress argument is always passed as an empty byte array.
        LC3if.SetAddress(NodeID, Subnet, New Byte() {})
    End Sub

    Friend Sub MSGTypeErrorTrigger(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
        RaiseEvent StackError(MsgDesc, ErrorCode)
    End Sub

    Friend Sub SendPeek(ByVal ID As Integer, ByVal MSGReply() As Byte)
        RaiseEvent Peek(ID, MSGReply)
    End Sub

    Friend Sub SendLumicanWarning(ByVal Warning As String)
        RaiseEvent LumicanWarning(Warning)
    End Sub

    ''' <summary>
    ''' Enqueues under the lock and logs the frame counts, counting a Nothing collection as zero.
    ''' The dequeue timer is armed only when it is not already running. For example, three messages
    ''' that arrive within 25 ms give one callback, which raises all three in arrival order.
    ''' </summary>
    Public Sub ProcessIncomingMessage(ByVal message As DataLLMessageCollection)

        Try
            SyncLock IncomingMessagesBuffer
                IncomingMessagesBuffer.Enqueue(message)

                Dim inCount As Int16 = 0
                Dim outCount As Int16 = 0


                ' CShort throws above 32767 frames, and the Catch below turns that into
                ' StackError.
                If Not message.outgoingMessageFrames Is Nothing Then outCount = CShort(message.outgoingMessageFrames.Count)
                If Not message.IncomingMessages Is Nothing Then inCount = CShort(message.IncomingMessages.Count)
                Console.WriteLine("NetworkLayer.ProcessIncomingMessage() frame counts - incoming:{0} outgoing{1}", inCount, outCount)

                If Not MessageDequeueWorking Then
                    MessageDequeueWorking = True
                    dequeueTimer.Change(25, 25)
                End If
            End SyncLock

        Catch ex As Exception
            RaiseEvent StackError("Error in ProcessIncomingMessage(): " & ex.ToString, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a timer thread and raises every queued message while holding the lock. Until the
    ''' handlers return, ProcessIncomingMessage waits on that lock.
    ''' </summary>
    Private Sub DequeueMessages(ByVal state As Object)
        SyncLock IncomingMessagesBuffer
            While IncomingMessagesBuffer.Count > 0
                RaiseEvent MessageDequeued(IncomingMessagesBuffer.Dequeue())
            End While
            ' The flag is cleared and the timer stopped inside the lock, so a message enqueued
            ' after the lock is released re-arms the timer.
            MessageDequeueWorking = False
            dequeueTimer.Change(Timeout.Infinite, Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The date and time payloads go out with the same header, the date first and then the time.
    ''' </summary>
    Friend Sub Timedaybroadcast(ByVal IsDaylightSavingsActive As Boolean, ByVal Time As Date)

        Dim paktheader As New ObvavanCAN_ApplicationCommonTypes_tag
        ' Destination subnet 255 and node 255, the same address the channel methods use.
        paktheader.Address.D8.DestinationSubnet = 255
        paktheader.Address.D8.DestinationNode = 255
        paktheader.serviceType = 1

        Dim datePay As New LumaCAN_API_SystemDateResponse_ParamTypes_tag
        Dim timePay As New LumaCAN_API_SystemTimeResponse_ParamTypes_tag

        ' Convert.ToInt32 maps True to 1 and False to 0 before the unsigned conversion.
        datePay.daylightSavingsActive = CUInt(Convert.ToInt32(IsDaylightSavingsActive))
        timePay.daylightSavingsActive = CUInt(Convert.ToInt32(IsDaylightSavingsActive))

        datePay.daylightSavingsType = 0
        timePay.daylightSavingsType = 0

        ' The year is kept as an offset from 2000, so 2024 becomes 24. CByte throws for years
        ' before 2000 or after 2255.
        datePay.year = CByte(Time.Year - 2000)
        datePay.month = CByte(Time.Month)
        datePay.date = CByte(Time.Day)

        ' DayOfWeek counts Sunday as 0, so this sends Sunday as 1 and Saturday as 7.
        datePay.dayOftheWeek = CUInt(CInt(Time.DayOfWeek) + 1)

        timePay.hour = CByte(Time.Hour)
        timePay.minute = CByte(Time.Minute)
        timePay.second = CByte(Time.Second)

        LC3if.TransmitDateResponse(paktheader, datePay)
        LC3if.TransmitTimeResponse(paktheader, timePay)
    End Sub

    ''' <summary>
    ''' The device number passes through CUShort and the enable flag becomes 1 or 0. A device number
    ''' outside 0 to 65535 throws to the caller.
    ''' </summary>
    Friend Sub NodeLocate(ByVal DestinationAddress As LumaCanAddress, ByVal DeviceNumber As Integer, ByVal Enable As Boolean)

        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        Dim IDReq As New LumaCAN_API_NodeIdRequest_ParamTypes_tag
        pakt.Address.D8.DestinationNode = CByte(DestinationAddress.NodeId)
        pakt.Address.D8.DestinationSubnet = CByte(DestinationAddress.Subnet)


        pakt.serviceType = CByte(1)

        Dim PAYLOAD As New LumaCAN_API_NodeLocate_ParamTypes_tag
        PAYLOAD.deviceNumber = CUShort(DeviceNumber)
        PAYLOAD.locateEnableOrDisable = CUInt(Convert.ToInt32(Enable))

        LC3if.TransmitNodeLocate(pakt, PAYLOAD)
    End Sub


    ''' <summary>
    ''' Reads the decimal digits of x as binary digits and returns their value as a decimal string.
    ''' Each digit is weighted by 2 raised to the number of digits after it. For x = 101 the weights
    ''' give 4 + 0 + 1, so it returns "5".
    ''' </summary>
    Private Function ToInteger(ByVal x As Long) As String
        Dim c As Char
        Dim i As Integer
        Dim r As String = String.Empty
        Dim m As Integer = 1
        Dim z As Integer = 1
        i = CStr(x).Length

        For Each c In CStr(x)
            For i = 1 To CStr(x).Length - z Step 1
                m = m * 2
            Next
            m = CInt(c.ToString) * m
            r = CStr(m + Val(r))
            z += 1
            m = 1
        Next
        Return r
    End Function

    ''' <summary>
    ''' Builds the binary digits from the least significant bit upward by prepending each remainder.
    ''' For x = 6 the steps give "0", "10" and then "110". Because the Do loop runs at least once, x
    ''' = 0 gives "0".
    ''' </summary>
    Private Function ToBin(ByVal x As Long) As String
        Dim w As String = ""
        Do
            If x Mod 2 <> 0 Then
                w = "1" + w
            Else
                w = "0" + w
            End If
            x = x \ 2
        Loop While x >= 1
        Return w
    End Function

    ''' <summary>
    ''' Fills the response payload from the firmware release bytes, type and subtype, with
    ''' runningAppCode fixed at 1, and sends it to the given subnet and node. Conversion errors such
    ''' as a value over 255 are raised as StackError.
    ''' </summary>
    Friend Sub NodeIDReply(ByVal SubNetID As Integer, ByVal NodeId As Integer, _
                           ByVal Type As Integer, ByVal SubType As Integer, _
                           ByVal MasterIDHigh As Integer, ByVal MasterIDLow As Integer, _
                           ByVal FirmwareRevHigh As Integer, ByVal FirmwareRevLow As Integer, ByVal FirmwareRevMaint As Integer)
        Try


            Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
            Dim IDreply As New LumaCAN_API_NodeIdResponse_ParamTypes_tag
            pakt.Address.D8.DestinationNode = CByte(NodeId)
            pakt.Address.D8.DestinationSubnet = CByte(SubNetID)
            IDreply.firmwareReleaseMajor = CByte(FirmwareRevHigh)
            IDreply.firmwareReleaseMinor = CByte(FirmwareRevLow)
            IDreply.firmwareReleaseMaintenance = CByte(FirmwareRevMaint)
            IDreply.runningAppCode = 1
            IDreply.type = CByte(Type)
            IDreply.subtype = CByte(SubType)
            LC3if.TransmitNodeIdResponse(pakt, IDreply)
        Catch ex As Exception
            RaiseEvent StackError("Error in NodeIDReply(): " & ex.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' The serviceType is 96 for ReplyExpected and 65 otherwise, the same choice PropertyQuery
    ''' makes. The request payload goes out with default contents. Exceptions reach the caller.
    ''' </summary>
    Friend Sub NodeIDQuery(ByVal SubNetID As Integer, ByVal NodeId As Integer, Optional ByVal MSGCastType As MsgTypes = MsgTypes.ReplyExpected)
        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag

        Dim IDReq As New LumaCAN_API_NodeIdRequest_ParamTypes_tag
        pakt.Address.D8.DestinationNode = CType(NodeId, Byte)
        pakt.Address.D8.DestinationSubnet = CType(SubNetID, Byte)

        If (MSGCastType = MsgTypes.ReplyExpected) Then
            pakt.serviceType = 96
        Else
            pakt.serviceType = 65
        End If

        LC3if.TransmitNodeIdQuery(pakt, IDReq)
    End Sub

    ''' <summary>
    ''' Adds one pair per entry of Channels, in order, setting only its dimmer number. An empty
    ''' array sends an empty channel list, and a negative channel number makes CUShort throw.
    ''' </summary>
    Friend Sub ChannelStatusQuery(ByVal Channels() As Short)

        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        pakt.Address.D8.DestinationNode = 255
        pakt.Address.D8.DestinationSubnet = 255
        Dim ChanStatQuery As New ExposedLumaCAN_API_SendChannelStatusQueryType
        Dim ChanStatQueryPair As New DimmerLevelPairType_tag
        For Each CStatq As Short In Channels
            ChanStatQueryPair.dimmer = CUShort(CStatq)
            ChanStatQuery.channelList.Add(ChanStatQueryPair)
        Next

        LC3if.TransmitChannelStatusQuery(pakt, ChanStatQuery)
    End Sub


    ''' <summary>
    ''' Sends one dimmer and level pair with the given priority and fade time. For example,
    ''' ChannelFade(5, 2000, 12, 128) sends priority 5, fade 2000, dimmer 12 and level 128. A level
    ''' outside 0 to 255 throws on the Byte conversion.
    ''' </summary>
    Friend Sub ChannelFade(ByVal FadePriority As Integer, ByVal Time As Integer, ByVal Dimmer As Integer, ByVal value As Integer, Optional ByVal MSGCastType As MsgTypes = MsgTypes.Noreply)
        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        Dim ChanFadeQueryPair As New DimmerLevelPairType_tag
        Dim IDReq As New LumaCAN_API_NodeIdRequest_ParamTypes_tag
        pakt.Address.D8.DestinationNode = 255
        pakt.Address.D8.DestinationSubnet = 255

        pakt.serviceType = 32

        Dim chanfade As New ExposedLumaCAN_API_SendChannelFadeType
        chanfade.priority = CByte(FadePriority)
        chanfade.fade = CUInt(Time)


        ChanFadeQueryPair.dimmer = CType(Dimmer, UInt16)
        ChanFadeQueryPair.targetLevel = CType(value, Byte)
        chanfade.channelList.Add(ChanFadeQueryPair)

        LC3if.TransmitChannelFade(pakt, chanfade)



    End Sub

    ''' <summary>
    ''' Built like ChannelFade but with the relinquish payload type. The target level is fixed at 0,
    ''' so only the dimmer, priority and fade time vary.
    ''' </summary>
    Friend Sub ChannelRelinquish(ByVal FadePriority As Integer, ByVal Time As Integer, ByVal Dimmer As Integer, Optional ByVal MSGCastType As MsgTypes = MsgTypes.Noreply)
        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        Dim ChanFadeQueryPair As New DimmerLevelPairType_tag
        Dim IDReq As New LumaCAN_API_NodeIdRequest_ParamTypes_tag
        pakt.Address.D8.DestinationNode = 255
        pakt.Address.D8.DestinationSubnet = 255

        pakt.serviceType = 32

        Dim chanfade As New ExposedLumaCAN_API_SendChannelRelinquishType
        chanfade.priority = CByte(FadePriority)
        chanfade.fade = CUInt(Time)


        ChanFadeQueryPair.dimmer = CType(Dimmer, UInt16)
        ChanFadeQueryPair.targetLevel = 0
        chanfade.channelList.Add(ChanFadeQueryPair)

        LC3if.TransmitChannelRelinquish(pakt, chanfade)
    End Sub
    ''' <summary>
    ''' Packs the property bytes and sub-properties into one unmanaged buffer for the engine. For
    ''' property bytes 3 and 7 and SubProps {1}, the buffer holds {3, 7, 1} and the length is 3.
    ''' </summary>
    Public Sub PropertyQuery(ByVal DestinationAddress As LumaCanAddress, ByVal ExpectedReplyAddresses As List(Of LumaCanAddress), _
                             ByVal PropertyNumberByteOne As Byte, ByVal PropertyNumberByteTwo As Byte, _
                             ByVal SubProps() As Byte, ByVal UniqueMessageId As Guid, Optional ByVal MSGCastType As MsgTypes = MsgTypes.ReplyExpected)


        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        Dim propValue As New LumaCAN_API_PropertyQueryRequest_ParamTypes_tag
        Dim sendPayload(SubProps.Length + 1) As Byte


        pakt.Address.D8.DestinationNode = CType(DestinationAddress.NodeId, Byte)
        pakt.Address.D8.DestinationSubnet = CType(DestinationAddress.Subnet, Byte)

        If (MSGCastType = MsgTypes.ReplyExpected) Then
            pakt.serviceType = 96
        Else
            pakt.serviceType = 65
        End If

        ' The two property-number bytes come first and the sub-properties follow, as in
        ' PropertyWriteSync. The length counts SubProps.Length + 2 bytes.
        Array.Copy(SubProps, 0, sendPayload, 2, SubProps.Count)
        sendPayload(0) = PropertyNumberByteOne
        sendPayload(1) = PropertyNumberByteTwo
        ' The length is stored as a byte, so more than 253 sub-properties makes CByte throw.
        propValue.propertySubPropertyLength = CByte(sendPayload.Count)
        ' The engine receives only a pointer, so the bytes are copied to unmanaged memory, which
        ' stays valid only until FreeHGlobal runs after TransmitPropertyQuery returns.
        Dim payloadPtr As IntPtr = Marshal.AllocHGlobal(sendPayload.Count)
        Marshal.Copy(sendPayload, 0, payloadPtr, sendPayload.Count)
        propValue.propertySubPropertiesPtr = payloadPtr

        LC3if.TransmitPropertyQuery(pakt, propValue)
        Marshal.FreeHGlobal(payloadPtr)
    End Sub
    ''' <summary>
    ''' Sends a default time request to the given subnet and node. The packet's serviceType is left
    ''' at its default.
    ''' </summary>
    Public Sub TimeQuery(ByVal DestinationAddress As LumaCanAddress, ByVal ExpectedReplyAddresses As List(Of LumaCanAddress), _
                         ByVal PropertyNumberByteOne As Byte, ByVal PropertyNumberByteTwo As Byte)

        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag

        pakt.Address.D8.DestinationNode = CType(DestinationAddress.NodeId, Byte)
        pakt.Address.D8.DestinationSubnet = CType(DestinationAddress.Subnet, Byte)

        Dim Query2 As New LumaCAN_API_SystemTimeRequest_ParamTypes_tag

        LC3if.TransmitTimeQuery(pakt, Query2)
    End Sub
    ''' <summary>
    ''' Sends the write up to five times through the engine's synchronous call, stopping early once
    ''' an attempt leaves no outstanding network or application replies. After the last attempt it
    ''' raises a warning listing the panels that are still missing and returns their addresses. Each
    ''' attempt resends the same packet with the full expected-address lists.
    ''' </summary>
    Public Function PropertyWriteSync(ByVal DestinationAddress As LumaCanAddress, ByVal ExpectedNetworkAckAddresses As List(Of LumaCanAddress), _
                      ByVal ExpectedPropertyWriteAckAddresses As List(Of LumaCanAddress), _
                     ByVal PropertyNumberByteOne As Byte, ByVal PropertyNumberByteTwo As Byte, _
                     ByVal SubProps() As Byte, ByVal Value() As Byte, _
                      ByVal timeout As Integer) As List(Of LumaCanAddress)

        Dim pakt As New ObvavanCAN_ApplicationCommonTypes_tag
        Dim propValue As New LumaCAN_API_PropertyWriteRequest_ParamTypes_tag
        Dim expectedNetworkAck As New List(Of LumaCAN_AdrType_tag)
        Dim expectedPropertyWriteAck As New List(Of LumaCAN_AdrType_tag)
        Dim failedPanelsReturn As New List(Of LumaCanAddress)
        Dim failedApplicationReplies As New List(Of LumaCanAddress)
        Dim subPropArray As New List(Of Byte)
        Dim errorMessage As String


        ' The sub-property block is the two property-number bytes followed by SubProps, the same
        ' layout PropertyQuery uses.
        subPropArray.Add(PropertyNumberByteOne)
        subPropArray.Add(PropertyNumberByteTwo)


        For Each bByte As Byte In SubProps
            subPropArray.Add(bByte)
        Next

        ' When network acks are turned off, this list stays empty and serviceType is set to 65
        ' below. Only application-level write acks are then awaited.
        If NetworkInteraction.turnOffNetworkAcks = False Then
            For Each addy As LumaCanAddress In ExpectedNetworkAckAddresses
                Dim expectedAddress As New LumaCAN_AdrType_tag
                expectedAddress.Split.Node = CByte(addy.NodeId)
                expectedAddress.Split.Subnet = CByte(addy.Subnet)
                expectedNetworkAck.Add(expectedAddress)
            Next
        End If
        For Each addy As LumaCanAddress In ExpectedPropertyWriteAckAddresses
            Dim expectedAddress As New LumaCAN_AdrType_tag
            expectedAddress.Split.Node = CByte(addy.NodeId)
            expectedAddress.Split.Subnet = CByte(addy.Subnet)
            expectedPropertyWriteAck.Add(expectedAddress)
        Next
        Dim response As New WaitElement
        Dim expectedNetworkAckReturned As New List(Of Replyelement)
        ' Both unmanaged buffers are allocated before the Try, so the Finally can free them after
        ' every attempt has finished or an exception has been rethrown.
        Dim propValuePUnPtr As IntPtr = Marshal.AllocHGlobal(subPropArray.Count)
        Dim propValuePV As IntPtr = Marshal.AllocHGlobal(Value.Count)
        Dim counter As Integer = 0
        Dim Address As String = String.Empty
        Dim PValue As String = String.Empty
        Dim ExceptionName As String = String.Empty
        Dim retrycountisthere As Boolean = False

        Try
            Marshal.Copy(subPropArray.ToArray, 0, propValuePUnPtr, subPropArray.Count)
            Marshal.Copy(Value, 0, propValuePV, Value.Count)
            propValue.propertySubPropertiesPtr = propValuePUnPtr
            propValue.propertySubPropertyLength = CByte(subPropArray.Count)
            propValue.valuePtr = propValuePV
            propValue.valueCount = CByte(Value.Count)
            pakt.Address.D8.DestinationNode = CByte(DestinationAddress.NodeId)
            pakt.Address.D8.DestinationSubnet = CByte(DestinationAddress.Subnet)

            If NetworkInteraction.turnOffNetworkAcks = True Then
                pakt.serviceType = 65
            Else
                pakt.serviceType = 96
            End If

            pakt.returnAckNumber = 0
            ' The counter rises after every attempt, successful or not. The loop therefore ends
            ' after the first clean response, or after exactly five attempts if some addresses
            ' never reply. With both expected lists empty, the first response is normally clean
            ' and one attempt is made.
            Do Until counter >= 5 Or retrycountisthere = True
                response = LumaCANStackEngine.GetObj.TransmitPropertyWriteSync(pakt, propValue, timeout, expectedNetworkAck, expectedPropertyWriteAck)
                If response.ExpectedAppReplys.Count = 0 And _
                    response.ExpectedReplys.Count = 0 Then
                    retrycountisthere = True 'successful transmission no need to retry
                Else
                    ' These strings are rebuilt after the loop for the warning text; the copies
                    ' built here are overwritten there.
                    Address = String.Empty
                    For Each item As Byte In subPropArray
                        Address = Address & item & " "
                    Next
                    PValue = String.Empty
                    For Each PazVal As Byte In Value
                        PValue = PValue & PazVal & " "
                    Next
                End If
                counter += 1
            Loop


        Catch ex As Exception
            Throw ex
        Finally
            Marshal.FreeHGlobal(propValuePUnPtr)
            Marshal.FreeHGlobal(propValuePV)

        End Try

        Dim TheTuple As Boolean = True
        ' Only the last attempt's response decides the result.
        If (response.ExpectedAppReplys.Count > 0 Or response.ExpectedReplys.Count > 0) Then
            Dim missingAppPanels As String = String.Empty
            For Each failedP As LumaCAN_AdrType_tag In response.ExpectedAppReplys
                If missingAppPanels = String.Empty Then
                    missingAppPanels = "Panels not sending App Ack:"
                End If
                missingAppPanels = missingAppPanels & "  " & failedP.Split.Subnet & ":" & failedP.Split.Node
                failedApplicationReplies.Add(New LumaCanAddress(failedP.Split.Node, failedP.Split.Subnet))
            Next
            Dim missingPanels As String = String.Empty
            For Each failedP As LumaCAN_AdrType_tag In response.ExpectedReplys
                If missingPanels = String.Empty Then
                    missingPanels = "Panels not sending Network Ack:"
                End If
                missingPanels = missingPanels & "  " & failedP.Split.Subnet & ":" & failedP.Split.Node
                failedPanelsReturn.Add(New LumaCanAddress(failedP.Split.Node, failedP.Split.Subnet))
            Next
            Address = String.Empty
            For Each item As Byte In subPropArray
                Address = Address & item & " "
            Next
            PValue = String.Empty
            For Each PazVal As Byte In Value
                PValue = PValue & PazVal & " "
            Next
            ' With property bytes 2 and 5, no sub-properties and value {10, 20}, the text reads
            ' "Lumican property write error:  2 5  10 20  . " followed by the missing-panel lists
            ' in subnet:node form.
            SendLumicanWarning("Lumican property write error:  " & Address & " " & PValue & " . " & missingAppPanels & " " & missingPanels)

            ' Only the first application failure is tested. If Contains finds it among the network
            ' failures, the whole application list is dropped, and the network failures are then
            ' appended, so the result is either the network list alone or the application list
            ' followed by it.
            If (failedApplicationReplies.Count > 0) Then
                If (failedPanelsReturn.Contains(failedApplicationReplies(0))) Then
                    failedApplicationReplies.Clear()
                End If
            End If
            failedApplicationReplies.AddRange(failedPanelsReturn)
        End If
        ' Panels still lacking a network or application acknowledgement after the last attempt are
        ' returned. An empty list means none remained.
        Return failedApplicationReplies
    End Function

    ''' <summary>
    ''' Takes the number of frames still to follow, inverts its bits and keeps the low four, then
    ''' adds 16 on the first frame. NumFrames 3 and FrameNumber 1 give A = 2, which becomes 13 and
    ''' then 29. FrameNumber 3 gives A = 0, which becomes 15.
    ''' </summary>
    Private Function GetSequenceNumber(ByVal NumFrames As Integer, ByVal FrameNumber As Integer) As Integer
        ' Throws when FrameNumber is greater than NumFrames or the difference is over 255, because
        ' the result must fit in a Byte.
        Dim A As Byte = CType(NumFrames - FrameNumber, Byte)
        ' A BitArray built from a byte holds its least significant bit at index 0, so indexes 4 to
        ' 7 clear the high nibble.
        Dim BA As New BitArray(New Byte() {A})
        BA = BA.Not
        BA(7) = False
        BA(6) = False
        BA(5) = False
        BA(4) = False
        Dim B(1) As Byte
        BA.CopyTo(B, 0)
        If FrameNumber = 1 Then B(0) += CByte(16)
        Return B(0)
    End Function

    ''' <summary>
    ''' The class subscribes to its own Peek with an empty body. Outside subscribers still receive
    ''' every Peek raised through SendPeek.
    ''' </summary>
    Private Sub NetworkLayer_Peek(ByVal ID As Integer, ByVal MSGReply() As Byte) Handles Me.Peek
    End Sub

    ''' <summary>
    ''' Likewise empty. StackError still reaches outside subscribers from the constructor,
    ''' MSGTypeErrorTrigger and the Catch blocks.
    ''' </summary>
    Private Sub NetworkLayer_StackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer) Handles Me.StackError
    End Sub

End Class
