' Wraps a CAN adapter through the Canlib library as one shared instance. GetObject builds it on
' first use; the constructor initializes Canlib and opens the first usable channel at 125 kbit/s,
' keeping the handle in the shared CHolder. Transmit sends an extended-ID frame and raises Peek
' with the bytes sent. CANReadMsgSync and CANReadMsg read frames, raise NewMessageArrival for each
' extended frame and CanStackError on failures, and keep reading until the receive queue is empty.
' Received fields live in shared variables that each read refills. A failed read or write sets
' ErrorOccured, so the next CANReadMsgSync closes and reopens the channel.
Option Explicit On

Imports canlibCLSNET
Imports System.Threading
Imports System.Runtime.InteropServices


Friend Class Kvaser
    Private CAN_status As Canlib.canStatus
    Private strErrMsg As String
    Private ObjBuffer As Object
    Private ErrorOccured As Boolean

    Public Event CanStackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
    Public Event NewMessageArrival(ByVal ID As Integer, ByVal MSGReply() As Byte, ByVal dlc As Byte, ByVal time As Long)
    Public Event Peek(ByVal ID As Integer, ByVal MSGReply() As Byte, ByVal time As Long)

    ''' <summary>
    ''' Holds {identifier, bytes, length} of the last frame given to Transmit. Transmit clears it
    ''' before writing and sets it afterwards.
    ''' </summary>
    Private Shared objPeekMsg() As Object



    Private Shared objSingle As Kvaser 'Kvaser Insure that we only crate a the object once

    ''' <summary>
    ''' Handle returned by Open, or -1 when no channel could be opened. Every read, write and close
    ''' uses it.
    ''' </summary>
    Public Shared CHolder As Integer 'Ensure one thread at a time has controll over the holder
    Private LumaCANSubNet As Integer
    Private LumaNodeID As Integer

    'Canred Members
    Private Shared stat As Integer
    ''' <summary>
    ''' id, dlc, Flags and time are filled as ByRef outputs of canRead/canReadWait. Realtransmit
    ''' also overwrites time with the adapter timer after a write.
    ''' </summary>
    Private Shared id As Integer
    Private Shared dlc As Integer
    Private Shared Flags As Integer
    Private Shared time As Long


    'Sendmessage Members

    Private Shared idP As Integer

    Private My_lasttime As Long



    ''' <summary>
    ''' The constructor is private, so callers get the instance only through GetObject.
    ''' </summary>
    Private Sub New(Optional ByVal Packet As String = "")
        ErrorOccured = False
        CANInitialize()
        CHolder = Open()
        ' Open returns -1 both when no channel accepts the open and when it throws, so either case
        ' shows this message.
        If CHolder < 0 Then MsgBox("A Kvaser was not found. Insure your device driver is up-to-date and all connections secure")

    End Sub
    ''' <summary>
    ''' Eight-byte receive buffer, the largest classic CAN payload. Every read fills this same
    ''' array, and it is what NewMessageArrival handlers receive.
    ''' </summary>
    Private Shared msg(7) As Byte

    Private Shared msgP(7) As Byte

    'Counter for the number of packet received.
    Private Shared count As Integer = 0
    Public Shared counter2 As Integer = 0
    Private Shared errorcount As Integer = 0

    'Variable for the purpose of testing if the file is already in used.  

    Private Shared isworking As Boolean = False


    Private Shared LogActive As Boolean = True

    Public Property Logfiles() As Boolean
        Get
            Return LogActive
        End Get
        Set(ByVal value As Boolean)
            LogActive = value
        End Set
    End Property

    Private Shared property setincomingmsg as Object()
        get
            return objPeekMsg
        End get
        Set(ByVal value As object())
            objpeekmsg = value
        End Set
    End Property


    Private Shared ISCreated As Boolean = False

    ''' <summary>
    ''' The first call sets ISCreated and constructs the instance; later calls return that same
    ''' instance.
    ''' </summary>
    Public Shared Function GetObject() As Kvaser

        If Not ISCreated Then
            ISCreated = True
            objSingle = New Kvaser()
            Return objSingle
        Else
            Return objSingle
        End If

    End Function

    Private Sub CANInitialize()

        Try
            Canlib.canInitializeLibrary()
        Catch ex As Exception
            strErrMsg = "An error Occured wiithin the CAN Initialization " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Tries channels 0 to n-1 in order and configures and returns only the first handle that
    ''' canOpenChannel accepts (a non-negative value). If numChannels is 0, hnd is declared with
    ''' upper bound -1 and is empty, the loop never runs, and the result is -1.
    ''' </summary>
    Private Function Open() As Integer
        Try
            ErrorOccured = False
            Dim numChannels As Integer
            Canlib.canGetNumberOfChannels(numChannels)
            Dim hnd(numChannels - 1) As Integer

            Dim i As Integer


            For i = 0 To numChannels - 1
                hnd(i) = Canlib.canOpenChannel(i, 0)

                If hnd(i) >= 0 Then

                    ' head first receives the current timer scale, then the scale is set to 10.
                    ' Both return codes are summed into res and checked together.
                    Dim head As UInt32 = 1
                    Dim res As Integer

                    res = 0
                    res += canlibCLSNET.Canlib.canIoCtl(hnd(i), canlibCLSNET.Canlib.canIOCTL_GET_TIMER_SCALE, head)

                    head = 10
                    res += canlibCLSNET.Canlib.canIoCtl(hnd(i), canlibCLSNET.Canlib.canIOCTL_SET_TIMER_SCALE, head)


                    If res < 0 Then
                        MsgBox("An Error Has happend after turning the Kavasar on")
                    End If
                    ' Uses the predefined 125K bitrate constant; the trailing zero timing
                    ' arguments are left to that constant.
                    res = canlibCLSNET.Canlib.canSetBusParams(hnd(i), canlibCLSNET.Canlib.canBITRATE_125K, 0, 0, 0, 0, 0)
                    If res < 0 Then
                        MsgBox("Could Not Set Baud Rate (Other app may have Control)")
                    End If

                    res = canlibCLSNET.Canlib.canBusOn(hnd(i))

                    If res < 0 Then
                        MsgBox("An Error Has happend after turning the Kavasar on")
                    End If

                    ' Returns right away, so channels after the first usable one are never opened.
                    Return hnd(i)
                End If
            Next i

            Return -1
        Catch ex As Exception
            strErrMsg = "An error Occured wiithin the CAN Initialization " & ex.Message
            Return -1
        End Try
    End Function


    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Clears the stored last frame, writes the frame, raises Peek with the adapter time captured
    ''' right after the write, then records the frame as the last one sent.
    ''' </summary>
    Public Sub Transmit(ByVal Identifier As Integer, ByVal msg() As Byte, Optional ByVal BodLength As Integer = 8)
        setincomingmsg = Nothing
        Realtransmit(Identifier, (msg), BodLength)

        Dim objMsg() As Object

        RaiseEvent Peek(Identifier, msg, time)

        objMsg = {Identifier, msg, BodLength}
        setincomingmsg = objMsg
    End Sub
    Private Sub Realtransmit(ByVal Identifier As Integer, ByVal msg() As Byte, ByVal BodLength As Integer)

        Dim status As Object
        ' Every outgoing frame is flagged as extended, so identifiers are sent as 29-bit values.
        status = Canlib.canWrite(CHolder, Identifier, msg, BodLength, Canlib.canMSG_EXT)
        time = canlibCLSNET.Canlib.canReadTimer(CHolder)

        If status < 0 Then
            RaiseEvent CanStackError("TX Error: " & status.ToString(), 32)
            ErrorOccured = True
        End If
    End Sub

    '---------------------------------------------------------------------------------------------
    'Pushes the incoming messages down a line to the respective method that will handle it
    Private Sub push(ByVal Id As Integer, ByVal msg() As Byte)

        ' Exceptions thrown by NewMessageArrival handlers are swallowed here, so one failing
        ' handler does not stop the caller.
        Try
            RaiseEvent NewMessageArrival(Id, msg, dlc, time)

        Catch ex As Exception

        End Try

    End Sub
    '---------------------------------------------------------------------------------------------

    Private Property LastTime() As Long
        Get
            ' SyncLock on the instance keeps reads and writes of the last-time value from
            ' interleaving across threads.
            SyncLock Me
                Return My_lasttime
            End SyncLock
        End Get
        Set(ByVal value As Long)
            SyncLock Me
                My_lasttime = value
            End SyncLock
        End Set
    End Property


    Public ReadOnly Property Current_Time() As Long
        Get
        End Get
    End Property
    Public ReadOnly Property Idletime() As Integer
        Get
        End Get
    End Property

    ''' <summary>
    ''' Waits up to timeout milliseconds for a first frame. Returns 2 if none arrives; otherwise it
    ''' drains the queue and returns the last status, which is canERR_NOMSG after a normal drain or
    ''' a negative error code.
    ''' </summary>
    Public Function CANReadMsgSync(ByVal timeout As Integer) As Integer
        Dim stat As Object
        Dim RunOnce As Boolean = True

        ' Recovers from an earlier failure by closing the old handle, if one exists, and reopening
        ' before waiting.
        If ErrorOccured Then
            If CHolder >= 0 Then Canlib.canClose(CHolder)
            CHolder = Open()
        End If

        Try

            stat = Canlib.canReadWait(CHolder, id, msg, dlc, Flags, time, timeout)
            If stat = Canlib.canERR_NOMSG Then Return 2


            If stat < 0 Then

                RaiseEvent CanStackError("RX Error: ERR" & stat.ToString(), 32)
                ErrorOccured = True
            End If
        Catch ex As Exception
            Throw ex
        End Try


        ' Each pass handles the frame already read, then reads the next one without waiting. The
        ' loop ends when the queue is empty or on any error other than an invalid handle.
        While RunOnce
            If stat = Canlib.canOK Then

                ' Only frames with the extended flag are passed on to NewMessageArrival;
                ' standard-ID frames are read and dropped.
                If (Flags And Canlib.canMSG_EXT) Then
                    'Buffering incoming packet
                    RaiseEvent NewMessageArrival(id, msg, dlc, time)
                End If

                ' Error frames and overruns close the channel. If the next canRead then returns
                ' canERR_INVHANDLE, the loop reopens the channel through Open and keeps reading.
                If (Flags And Canlib.canMSG_Error_FRAME) Then
                    RaiseEvent CanStackError("CanMsg_Error_Frame", 32)
                    Canlib.canClose(CHolder)
                End If

                If (Flags And Canlib.canMSG_HW_OVERRUN) Then
                    RaiseEvent CanStackError("HardWareOverrun", 32)
                    Canlib.canClose(CHolder)
                End If

                If (Flags And Canlib.canMSG_SW_OVERRUN) Then
                    RaiseEvent CanStackError("SoftwareOverrun", 32)
                    Canlib.canClose(CHolder)
                End If
            End If

            Try

                stat = Canlib.canRead(CHolder, id, msg, dlc, Flags, time)

            Catch ex As Exception
                Throw ex
            End Try

            If stat = Canlib.canERR_NOMSG Then
                RunOnce = False
            ElseIf stat < 0 Then

                RaiseEvent CanStackError("RX Error: ERR" & stat.ToString(), 32)

                ' On an invalid handle the channel is reopened and the loop continues; any other
                ' error stops the loop and marks ErrorOccured.
                If stat = Canlib.canERR_INVHANDLE Then
                    CHolder = Open()
                Else
                    ErrorOccured = True
                    RunOnce = False
                End If
            End If
        End While
        Return stat

    End Function
    ''' <summary>
    ''' Same draining loop as CANReadMsgSync, except that the first read does not wait and there is
    ''' no reopen at the start. event_flg is used only in error texts.
    ''' </summary>
    Public Function CANReadMsg(ByVal event_flg As Byte) As Integer
        Dim stat As Object
        Dim RunOnce As Boolean = True

        Try

            stat = Canlib.canRead(CHolder, id, msg, dlc, Flags, time)
            If stat = Canlib.canERR_NOMSG Then Return 2


            If stat < 0 Then

                RaiseEvent CanStackError("RX Error: " & event_flg.ToString & " ERR" & stat.ToString(), 32)
                ErrorOccured = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
        While RunOnce

            If stat = Canlib.canOK Then
                If (Flags And Canlib.canMSG_EXT) Then

                    RaiseEvent NewMessageArrival(id, msg, dlc, time)

                End If

                If (Flags And Canlib.canMSG_Error_FRAME) Then

                    RaiseEvent CanStackError("CanMsg_Error_Frame", 32)
                    Canlib.canClose(CHolder)
                End If

                If (Flags And Canlib.canMSG_HW_OVERRUN) Then
                    RaiseEvent CanStackError("HardWareOverrun", 32)
                    Canlib.canClose(CHolder)
                End If

                If (Flags And Canlib.canMSG_SW_OVERRUN) Then
                    RaiseEvent CanStackError("SoftwareOverrun", 32)
                    Canlib.canClose(CHolder)
                End If

            End If

            Try
                stat = Canlib.canRead(CHolder, id, msg, dlc, Flags, time)

            Catch ex As Exception
                Throw ex
            End Try

            If stat = Canlib.canERR_NOMSG Then
                RunOnce = False
            ElseIf stat < 0 Then

                RaiseEvent CanStackError("RX Error: " & event_flg.ToString & " ERR" & stat.ToString(), 32)

                If stat = Canlib.canERR_INVHANDLE Then
                    CHolder = Open()
                Else
                    ErrorOccured = True
                    RunOnce = False
                End If
            End If

        End While
        Return stat

    End Function
End Class
