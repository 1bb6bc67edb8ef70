' Drives a Kvaser CAN channel through canlib as one shared instance. GetObject builds it once; the
' constructor initializes the library, opens the first usable channel at 125 kbit/s, starts a
' stopwatch and launches a background receive thread. Outgoing frames go through ExecuteMsg, which
' writes them, raises Peek and stores a copy in the shared peek slot. The receive thread calls
' CANReadMsgSync in a loop, raising NewMessageArrival for extended frames and CanStackError on
' faults. Transmits and received extended frames both stamp LastTime, which GetBusIdleTime
' measures from, and a read or write fault sets ErrorOccured so the next read reopens the channel.
Imports canlibCLSNET
Imports System.Threading

Namespace PhysicalLayer
Public Class Kvaser
    Implements PrinoNo.IPhysical

#Region "WindowsMessageStuff"
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
#End Region

#Region "Singleton Code"
    Shared objPeekMsg() As Object
    Shared objSingle As Kvaser
    Dim ObjBuffer
    Shared isworking As Boolean = False
    Shared ISCreated As Boolean = False
    Shared LibLock As New Object
    Shared LibTranLock As New Object

    Private CAN_status As Canlib.canStatus
    Dim strErrMsg As String
    Private ErrorOccured As Boolean = False


#Region "Logging Code"
    Shared LogActive As Boolean = True

#End Region 'Logging Code


    Private CHolder As Int32
    Private PrinoNoSubNet As Integer
    Private SyberioNodeID As Integer
    ''' <summary>
    ''' These receive fields are Shared and overwritten by every read, so their values only mean
    ''' something right after a read on the receive thread.
    ''' </summary>
    Private Shared CAN_Handle As Integer
    Private Shared id As Integer  ' Message identifier
    Private Shared dlc As Integer  ' length of message
    Private Shared msgP(7) As Byte  ' Message text
    Private Shared Flags As Integer
    Private Shared time As Integer
    Private Shared idP As Integer

    Private Shared IdleTime As Int32 = 0
    Private Shared count As Integer = 0
    Private Shared errorcount As Integer = 0
    Private My_lasttime As Long


    Private time_lock As New Object
    Private lkBusIdleCall As New Object
    Private stopwatch As New Stopwatch
    Private failed As Boolean = False

    Private rxthread As Thread


    ''' <summary>
    ''' The code passed is a CanStackErrorType value, or 0 for a caught exception.
    ''' </summary>
    Public Event CanStackError(MsgDesc As String, ErrorCode As Integer) Implements PrinoNo.IPhysical.CanStackError
    Public Event NewMessageArrival(ID As Integer, MSGReply() As Byte) Implements PrinoNo.IPhysical.NewMessageArrival
    Public Event Peek(ID As Integer, MSGReply() As Byte) Implements PrinoNo.IPhysical.Peek


    ''' <summary>
    ''' Private, so instances come only from GetObject. If Open returns -1, a message box is shown
    ''' but construction goes on with CHolder at -1, and the receive thread still starts.
    ''' </summary>
    Private Sub New(Optional Packet As String = "")

        CANInitialize()
        CHolder = Open()
        stopwatch.Start()
        If CHolder < 0 Then
            MsgBox("A Kvaser was not found. Insure your device driver is up-to-date and all connections secure")
        End If

        If rxthread IsNot Nothing Then
            rxthread.Abort()
            rxthread.Join()
        End If
        rxthread = New Thread(AddressOf rxprocess)
        ' A background thread, so the endless receive loop does not keep the process alive at
        ' exit.
        rxthread.IsBackground = True
        rxthread.Start()
    End Sub

#Region "Create/Re-Create the object"


    ''' <summary>
    ''' ISCreated is set before construction, so every call after the first returns objSingle
    ''' instead of building another instance.
    ''' </summary>
    Shared Function GetObject() As Kvaser
        If ISCreated = False Then
            ISCreated = True
            objSingle = New Kvaser()
            Return objSingle
        Else
            Return objSingle
        End If
    End Function
#End Region
#End Region

#Region " Bus idle "
    ''' <summary>
    ''' Gives milliseconds since LastTime was stamped; for example, LastTime 1200 with the stopwatch
    ''' at 1500 gives 300. The first call, with LastTime still 0, stamps the current time and
    ''' returns 0. On an exception it raises a wait error, closes and reopens the channel and
    ''' returns 0.
    ''' </summary>
    Public ReadOnly Property GetBusIdleTime() As Long Implements PrinoNo.IPhysical.GetBusIdleTime
        Get
            Try
                SyncLock lkBusIdleCall
                    Dim current_time As Long = GetCurrent_Time
                    If LastTime = 0 Then
                        LastTime = current_time
                        Return 0
                    Else
                        Return current_time - LastTime
                    End If
                End SyncLock
            Catch ex As Exception
                RaiseEvent CanStackError("Error In GetBusIdleTime", CanStackErrorType.wait)
                Canlib.canClose(CHolder)
                CHolder = Open()
                Return 0
            End Try
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Guarded by time_lock because the receive thread and sending callers both read and write it.
    ''' </summary>
    Private Property LastTime() As Long
        Get
            SyncLock time_lock
                Return My_lasttime
            End SyncLock
        End Get
        Set(ByVal value As Long)
            SyncLock time_lock
                My_lasttime = value
            End SyncLock
        End Set
    End Property

#Region "Get the current time"
    ''' <summary>
    ''' Reads the stopwatch started in the constructor, so times count from this instance's
    ''' creation. While objSingle is still Nothing, as during construction, it raises a wait error
    ''' and returns the Long default, 0.
    ''' </summary>
    Public ReadOnly Property GetCurrent_Time() As Long Implements PrinoNo.IPhysical.GetCurrent_Time
        Get
            If objSingle IsNot Nothing Then
                Dim currenttime As Long
                SyncLock time_lock
                    currenttime = stopwatch.ElapsedMilliseconds
                End SyncLock
                Return currenttime
            Else
                RaiseEvent CanStackError("Error In GetBusIdleTime", CanStackErrorType.wait)

            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Holds the last sent frame as {Identifier, msg, BodLength}.
    ''' </summary>
    Private Shared Property setincomingmsg() As Object()
        Get
            Return objPeekMsg
        End Get
        Set(value As Object())
            objPeekMsg = value
        End Set
    End Property

    ''' <summary>
    ''' Must run before any other canlib call; a failure is reported with code 0, not thrown.
    ''' </summary>
    Private Sub CANInitialize()
        Try
            Canlib.canInitializeLibrary()
        Catch ex As Exception
            strErrMsg = "An error Occured wiithin the CAN Initialization - -" & ex.Message
            RaiseEvent CanStackError("Error in CANInitialize(): " & ex.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Tries channels in index order and returns the handle of the first that opens, after setting
    ''' 125 kbit/s and bus on; -1 if none opens or canlib throws. ErrorOccured is cleared first, so
    ''' a reopen also resets the fault state.
    ''' </summary>
    Private Function Open() As Integer
        Try
            ErrorOccured = False

            Dim chan As Integer
            Canlib.canGetNumberOfChannels(chan)
            Dim hnd(chan - 1) As Object
            Dim brs As Integer
            For i As Integer = 0 To chan - 1
                hnd(i) = Canlib.canOpenChannel(i, Canlib.canOPEN_OVERRIDE_EXCLUSIVE)
                If (hnd(i) >= 0) Then
                    If brs < 0 Then
                        MsgBox("An Error Has happend after turning the Kavasar on" & brs)
                    End If
                    brs = Canlib.canSetBusParams(hnd(i), Canlib.canBITRATE_125K, 0, 0, 0, 0, 0)
                    brs = Canlib.canBusOn(hnd(i))
                    If brs < 0 Then
                        MsgBox("An Error Has happend after turning the Kavasar on" & brs)
                    End If

                    Canlib.canSetNotify(hnd(i), CHolder, Canlib.canNOTIFY_RX Or Canlib.canNOTIFY_ERROR)



                ElseIf (hnd(i) = Canlib.canERR_NOMEM) Then
                    hnd(i) = CInt(Canlib.canResetBus(hnd(i)))
                End If
                ' Returning inside the loop means at most one channel is opened; later channels
                ' are not tried.
                If hnd(i) >= 0 Then
                    Return hnd(i)
                End If
            Next
            Return -1

        Catch ex As Exception
            strErrMsg = "An error Occured wiithin the CAN Initialization - -" & ex.Message
            RaiseEvent CanStackError("Error in Open(): " & ex.ToString, 0)
            Return -1
        End Try
    End Function

#Region "Sending Buffer"

    ''' <summary>
    ''' this sub act as a controller to handle both real message and fake message sending. 
    ''' This way you can peek in other part of the code as well
    ''' </summary>
    Public Sub ExecuteMsg(ByVal Identifier As Integer, ByVal msg() As Byte, Optional BodLength As Integer = 8) Implements IPhysical.ExecuteMsg


        ' While the write runs the slot is Nothing, so the previous frame is not left standing as
        ' the current one.
        setincomingmsg = Nothing
        Me.Realtransmit(Identifier, msg, BodLength)

        'Push the real package for peekers

        RaiseEvent Peek(Identifier, msg)

        'push the fake message in to the incoming pipe line
        Dim objIncomingMsg() As Object = {Identifier, msg, BodLength}
        setincomingmsg = objIncomingMsg


    End Sub
    ''' <summary>
    ''' LastTime is stamped before and after the write, so idle time restarts at both ends of a
    ''' canWrite that may block. LibTranLock keeps writes from different callers apart; a negative
    ''' status raises a fault and sets ErrorOccured, so the receive thread reopens the channel on
    ''' its next pass.
    ''' </summary>
    Private Sub Realtransmit(ByVal Identifier As Integer, ByVal msg() As Byte, ByVal BodLength As Integer)

        'Attempt to sned the message
        LastTime = GetCurrent_Time
        Dim tstat As Canlib.canStatus
        SyncLock LibTranLock
            tstat = Canlib.canWrite(Me.CHolder, Identifier, msg, BodLength, 4)

            If tstat < 0 Then
                RaiseEvent CanStackError("TX Error: " + tstat.ToString, CanStackErrorType.fault)
                ErrorOccured = True
            End If
        End SyncLock
        LastTime = GetCurrent_Time

    End Sub


#End Region

#Region "Receiving Buffer"

    ''' <summary>
    ''' Polls with a 100 ms wait for the life of the process; an exception that escapes
    ''' CANReadMsgSync ends the loop after one CanStackError, and nothing restarts it.
    ''' </summary>
    Public Sub rxprocess()
        Try
            While True
                Me.CANReadMsgSync(100)
            End While
        Catch ex As Exception
            RaiseEvent CanStackError("Error in rxprocess(): " & ex.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Waits up to timeout ms for one frame, then drains any further queued frames with
    ''' non-blocking canRead. Returns 2 when nothing arrived in the wait, otherwise the last canlib
    ''' status, which is canERR_NOMSG after a full drain.
    ''' </summary>
    Public Function CANReadMsgSync(ByVal timeout As Integer) As Integer
        Dim msgbuff(8) As Byte
        Dim done As Boolean = True

        Dim pending As New Object
        ' The reopen happens here on the receive thread after a transmit or read fault; Open
        ' clears the flag again.
        If (ErrorOccured) Then
            If CHolder >= 0 Then Canlib.canClose(CHolder)
            CHolder = Open()
        End If
        Try
            pending = Canlib.canReadWait(CHolder, id, msgbuff, dlc, Flags, time, timeout)
            If pending = Canlib.canERR_NOMSG Then
                Return 2
            End If
            If pending < 0 Then
                RaiseEvent CanStackError("RX Error: ERR" + pending.ToString, CanStackErrorType.fault)
                ErrorOccured = True
            End If
        Catch ex As Exception
            RaiseEvent CanStackError("Error in CANReadMsgSync(): " + ex.ToString, 0)
        End Try
        'If we have seen em, read all right now
        While done
            ' Only a successful read is dispatched. The first pass handles the frame from
            ' canReadWait, later passes the frame from the canRead at the end of the loop.
            If pending = Canlib.canOK Then

                If Flags <> Canlib.canMSG_EXT Then 'Some Basic debugging information
                    Dim debugState As Object = 0
                End If

                ' Only extended-identifier frames are forwarded and count as bus activity; other
                ' frames are read and dropped. The flag tests are bitwise, so error or overrun
                ' bits on the same frame are still handled below.
                If Flags And Canlib.canMSG_EXT Then
                    LastTime = GetCurrent_Time
                    ' Copies just dlc bytes, so subscribers get an array sized to the frame; dlc 3
                    ' gives a three-byte array.
                    Dim MSG() As Byte = New Byte(dlc - 1) {}
                    Array.Copy(msgbuff, MSG, dlc)
                    RaiseEvent NewMessageArrival(id, MSG)

                End If
                ' An error frame, and the flag bits 512 and 1024 reported as hardware and software
                ' overrun, each raise a fault and close the handle. The status of the next canRead
                ' then decides whether the channel is reopened at once or through ErrorOccured.
                If Flags And Canlib.canMSG_ERROR_FRAME Then
                    RaiseEvent CanStackError("CanMsg_Error_Frame", CanStackErrorType.fault)
                    Canlib.canClose(CHolder)
                End If
                If Flags And 512 Then
                    RaiseEvent CanStackError("HardWareOverrun", CanStackErrorType.fault)
                    Canlib.canClose(CHolder)
                End If
                If Flags And 1024 Then
                    RaiseEvent CanStackError("SoftwareOverrun", CanStackErrorType.fault)
                    Canlib.canClose(CHolder)
                End If


            End If
            Try
                pending = Canlib.canRead(CHolder, id, msgbuff, dlc, Flags, time)
            Catch ex As Exception
                RaiseEvent CanStackError("Error in CANReadMsgSync(): " + ex.ToString, 0)
            End Try
            ' canERR_NOMSG means the queue is empty and ends the drain normally.
            If pending = Canlib.canERR_NOMSG Then
                done = False
            ElseIf pending < 0 Then
                RaiseEvent CanStackError("RX Error: ERR" + pending.ToString, CanStackErrorType.fault)
                ' An invalid handle triggers a reopen here; any other negative status ends the loop,
                ' and the next call reopens.
                If pending = Canlib.canERR_INVHANDLE Then
                    CHolder = Open()
                Else
                    ErrorOccured = True
                    done = False
                End If
            End If
        End While
        Return pending
    End Function

#End Region

    ''' <summary>
    ''' Raises NewMessageArrival for a frame given by the caller, turning any exception from a
    ''' handler into a CanStackError instead of passing it on.
    ''' </summary>
    Private Sub push(ByVal Id As Integer, ByVal msg() As Byte)
        Try
            RaiseEvent NewMessageArrival(Id, msg)
        Catch ex As Exception
            RaiseEvent CanStackError("Error in push(): " + ex.ToString, 0)
        End Try
    End Sub

End Class
End Namespace
