' Runs one data link worker per subnet: a background thread takes received frames and outgoing
' message collections from two queues, sends collections one at a time under the parent
' collection's stack lock, and holds each one that expects replies in WaitingOutstandingMSG until
' its replies arrive. Callers use InputBufferInsert and OutputBufferInsert, which enqueue and
' signal DLLSignal. The loop handles incoming frames first, then outgoing ones, then retries, and
' it loops again without waiting while any stage did work. setgetRetryFlag runs a retry state
' machine under objlock and arms RetryTimer, whose callback sets rmTimeout and wakes the thread.
' Completed, timed-out and failed collections all go to the network layer's
' ProcessIncomingMessage, and the stack lock is released on those paths.
Imports System.Timers
Imports System.Threading

Friend Class DataLinkLayer

#Region "Member variables"

    ''' <summary>
    ''' Collections waiting to be sent. Only one reply-expecting collection is in flight at a time,
    ''' because ProcessOutgoingMsg stops while WaitingOutstandingMSG is non-empty.
    ''' </summary>
    Private OutputBuffer As New Queue(Of DataLLMessageCollection)
    ''' <summary>
    ''' Started in New and runs ProcessDLL for the life of the object; being a background thread, it
    ''' does not keep the process alive.
    ''' </summary>
    Private DLLprocessor As New Thread(AddressOf ProcessDLL)
    ''' <summary>
    ''' AutoReset, so several Set calls before a WaitOne collapse into one wake-up; ProcessDLL and
    ''' ProcessIncomingMsg make up for this by draining everything queued before waiting again.
    ''' </summary>
    Private DLLSignal As New EventWaitHandle(False, EventResetMode.AutoReset)
    ''' <summary>
    ''' Created disarmed (Infinite due time and period). setgetRetryFlag arms it as a one-shot of
    ''' retrytimeout milliseconds, and its callback runs on a pool thread and only sets rmTimeout.
    ''' </summary>
    Public WithEvents RetryTimer As New Threading.Timer(AddressOf setretrytimeout, Nothing, Timeout.Infinite, Timeout.Infinite)
    ''' <summary>
    ''' Collections already sent that still await replies. The list is also the lock object for
    ''' every read and change of its contents.
    ''' </summary>
    Public WaitingOutstandingMSG As New List(Of DataLLMessageCollection)
    Private Shared netLayer As NetworkLayer = NetworkLayer.GetObject
    Private Shared timeuntilretry As Integer = 3
    ''' <summary>
    ''' Shared by all instances, so changing it through setretryattempts changes the retry limit
    ''' checked in DidSendTransmition for every subnet.
    ''' </summary>
    Private Shared Retryattempts As Integer = 2
    ''' <summary>
    ''' Assigning Nothing to an Integer stores 0, so the "Not retrytimeout = Nothing" tests in
    ''' setgetRetryFlag treat 0 as "no reply timeout known" and refuse to arm the timer.
    ''' </summary>
    Private retrytimeout As Integer = Nothing
    Private InputBuffer As New Queue(Of DataLLMSG)
    Private objsubnetparent As DataLinkLayerCollection

    ''' <summary>
    ''' Current retry state. It is only read and written through setgetRetryFlag, under objlock,
    ''' because the timer callback and the worker thread both change it.
    ''' </summary>
    Private RetryFlag As eRetryMode = eRetryMode.rmWaitIdle
    Private objlock As New Object
    Private objtimerlock As New Object
    Public NameIdentifier As String
    Public Event ImNew()

    Private IgnoreMsg As Integer = 0
    ''' <summary>
    ''' Serializes whole runs of ProcessOutgoingMsg.
    ''' </summary>
    Private OutputBlocker As New Object

    ''' <summary>
    ''' Shared across instances; the dequeue paths call TrimExcess and reset the counter once it
    ''' reaches 1000.
    ''' </summary>
    Private Shared inputBufferDequeueCount As Integer
    Private Shared outputBufferDequeueCount As Integer
    Private dllProcessorName As String = String.Empty
    ''' <summary>
    ''' Set after the first successful per-address resend in a SendUniMultiRetry pass, so the
    ''' reply-address loop in DidSendTransmition resends only once per pass; the Finally there
    ''' clears it.
    ''' </summary>
    Private multiRetrySent As Boolean = False

#End Region

#Region "Properties"

    ''' <summary>
    ''' this is the time between retry attempts
    ''' </summary>
    ''' <value>
    ''' retry time in Miliseconds
    ''' </value>
    ''' <returns>current retry value in milisecond</returns>
    Public Shared Property setTimeUntilRetry() As Integer
        Get
            Return timeuntilretry
        End Get
        Set(ByVal value As Integer)
            timeuntilretry = value
        End Set
    End Property

    Public Shared Property setretryattempts() As Integer
        Get
            Return Retryattempts
        End Get
        Set(ByVal value As Integer)
            Retryattempts = value
        End Set
    End Property

    ''' <summary>
    ''' Getting returns the state. Setting is a request, not a plain store: some requested modes
    ''' change nothing, depending on the current state.
    ''' </summary>
    Public Property setgetRetryFlag() As eRetryMode
        Get
            SyncLock objlock
                Return RetryFlag
            End SyncLock
        End Get
        Set(ByVal value As eRetryMode)
            SyncLock objlock
                Select Case value
                    ' Returning to idle always disarms the timer, so a retry already scheduled
                    ' will not fire.
                    Case eRetryMode.rmWaitIdle : RetryFlag = eRetryMode.rmWaitIdle : RetryTimer.Change(Timeout.Infinite, Timeout.Infinite)
                    ' rmIdleTimeout is never stored. It turns into rmTimeout and wakes the thread
                    ' only when the state is rmWaitIdle; in any other state it is ignored.
                    Case eRetryMode.rmIdleTimeout : If RetryFlag = eRetryMode.rmWaitIdle Then RetryFlag = eRetryMode.rmTimeout : DLLSignal.Set()
                    Case eRetryMode.rmTimeout : RetryFlag = eRetryMode.rmTimeout : DLLSignal.Set()
                    ' Takes effect only when a timeout is known and the state is idle or waiting
                    ' after a generic ack. For example, retrytimeout 300 arms a 300 ms one-shot;
                    ' if already in rmWaitTimeCmdSpecific, the running timer is not restarted.
                    Case eRetryMode.rmWaitTimeCmdSpecific : If Not retrytimeout = Nothing Then If RetryFlag = eRetryMode.rmWaitIdle Or RetryFlag = eRetryMode.rmWaitTimeGenack Then RetryFlag = eRetryMode.rmWaitTimeCmdSpecific : RetryTimer.Change(retrytimeout, Timeout.Infinite)
                    ' Allowed only from idle, so a generic ack arriving after a command-specific
                    ' wait has started cannot replace that wait.
                    Case eRetryMode.rmWaitTimeGenack : If Not retrytimeout = Nothing Then If RetryFlag = eRetryMode.rmWaitIdle Then RetryFlag = eRetryMode.rmWaitTimeGenack : RetryTimer.Change(retrytimeout, Timeout.Infinite)
                End Select
            End SyncLock
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal Name As String, ByVal myParent As DataLinkLayerCollection)
        DLLprocessor.IsBackground = True
        dllProcessorName = Name
        DLLprocessor.Start()
        objsubnetparent = myParent
        NameIdentifier = Name
        RaiseEvent ImNew()

    End Sub
#End Region


#Region "Process Output Buffer Methods"


    ''' <summary>
    ''' Loop body of the worker thread. Each pass does at most one of: drain input, send output, or
    ''' run retries; whenever one reports work, the next pass skips the wait.
    ''' </summary>
    Private Sub ProcessDLL()
        Thread.CurrentThread.Name = "LumaCan.DataLinkLayer.ProcessDLL() thread: " & dllProcessorName
        Dim skipwait As Boolean = False
        Try
            Do
                ' The 200 ms bound makes the queues and retry state get polled even if a signal is
                ' lost.
                If Not skipwait = True Then DLLSignal.WaitOne(200, False)
                skipwait = False
                If ProcessIncomingMsg() Then
                    skipwait = True
                    Continue Do
                End If
                If ProcessOutgoingMsg() Then
                    skipwait = True
                    Continue Do
                End If
                ' this will look at all the transmitted frames waiting for a response.
                If setgetRetryFlag = eRetryMode.rmTimeout Then
                    If executeoutstanding() Then
                        skipwait = True
                        Continue Do
                    End If
                End If
            Loop
        Catch Exp As Threading.ThreadAbortException
            ' nothing may do here yet
        End Try
    End Sub

    ''' <summary>
    ''' The mask keeps the top 16 bits and the low 5 bits and ignores bits 5 to 15. For example
    ''' &amp;H00010020 and &amp;H00010000 compare equal.
    ''' </summary>
    Public Function MaskIdentityComparison(ByVal IdentA As Integer, ByVal IdentB As Integer) As Boolean
        Try
            Return ((IdentA And &HFFFF001F) = (IdentB And &HFFFF001F))
        Catch Exp As Exception
            subNetErrorTrigger("Error In MaskIdentityComparison: " & Exp.ToString, 0)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A frame with sub-command 14 and message type 15 counts as an acknowledgement. It only moves
    ''' the retry state toward rmWaitTimeGenack, and the caller then drops the frame.
    ''' </summary>
    Public Function CheckAck(ByVal IncomingMsg As DataLLMSG) As Boolean
        If IncomingMsg.G_SubCommand = 14 And IncomingMsg.G_MessageType = 15 Then
            setgetRetryFlag = eRetryMode.rmWaitTimeGenack
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing for acknowledgements, the finished collection once all its replies are in, a
    ''' partly answered collection, or a pooled wrapper for a frame nobody waits for.
    ''' ProcessIncomingMsg forwards only results whose IsCompleted is true.
    ''' </summary>
    Public Function ShouldIRaiseMessageEvent(ByVal IncomingMsg As DataLLMSG) As DataLLMessageCollection
        Dim success As DataLLMessageCollection = Nothing
        Dim PartialSuccess As DataLLMessageCollection
        Dim Unsolicited As DataLLMessageCollection
        Try
            ' returns a bigmessage when it should be raised and a null when it shouldn't - all internal handled is done first in kernel to system
            If CheckAck(IncomingMsg) Then Return Nothing
            SyncLock WaitingOutstandingMSG
                For Each BigMSG As DataLLMessageCollection In WaitingOutstandingMSG
                    ' BigMsg is a BigMSG outstanding...line 1
                    ' this look compare the incoming smg to the expected replies events and mark accordingly the node id in expected replies
                    ' next line say for each expected reply in the bigmsg...
                    For Each exp As DataLLFilter In BigMSG.expectedReplyFrames
                        ' A non-zero CompareTo result means the frame matches this filter. Only
                        ' the first matching filter of the first matching collection is used for
                        ' each frame.
                        If exp.CompareTo(IncomingMsg) <> 0 Then
                            ' While the filter still expects replies, the wait switches to the
                            ' command-specific timeout so the remaining nodes get their full time.
                            If exp.ExpectedReplies.Count > 0 And Not exp.isComplete Then setgetRetryFlag = eRetryMode.rmWaitTimeCmdSpecific
                            If BigMSG.IsCompleted Then success = BigMSG : GoTo ExitLoop
                            PartialSuccess = BigMSG
                            ' The GoTo leaves the SyncLock block, and VB releases the lock on the
                            ' way out.
                            GoTo Exitsub
                        End If
                    Next
                Next
ExitLoop:
                ' Once complete: clear the timeout, disarm the timer, release the parent's stack
                ' lock so queued output can proceed, and stop tracking the collection.
                If Not success Is Nothing Then
                    retrytimeout = Nothing
                    setgetRetryFlag = eRetryMode.rmWaitIdle
                    objsubnetparent.Unlock_Stack(Me, "ShouldIRaiseMessageEvent line 236")
                    WaitingOutstandingMSG.Remove(success)
                    PartialSuccess = success
                    GoTo Exitsub
                End If
            End SyncLock
            ' An unmatched frame is wrapped as an unsolicited, successful collection so it can
            ' still reach the network layer.
            Unsolicited = DataLLMessageCollectionPool.GetCollectionObjectFromPool(Nothing, Nothing, LumaCANTranslate.MsgTypes.ReplyExpected, False)
            Unsolicited.singlemessage = IncomingMsg
            Unsolicited.IsSuccessful = True
            Unsolicited.isunsolicited = True
            PartialSuccess = Unsolicited
Exitsub:
            Return PartialSuccess
        Catch Exp As Exception
            subNetErrorTrigger("Error In ShouldIRaiseMessageEvent: " & Exp.ToString, 0)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Enqueues and signals under the same lock, so the worker cannot miss an item that is already
    ''' queued.
    ''' </summary>
    Public Sub OutputBufferInsert(ByVal Item As DataLLMessageCollection)
        Try
            SyncLock OutputBuffer
                OutputBuffer.Enqueue(Item)
                DLLSignal.Set()
            End SyncLock
        Catch Exp As Exception
            subNetErrorTrigger("Error In OutputBufferInsert: " & Exp.ToString, 0)
        End Try
    End Sub

#End Region

#Region "Process Input Buffer Methods"

    ''' <summary>
    ''' Only the enqueue needs the lock; the signal just wakes the worker.
    ''' </summary>
    Public Sub InputBufferInsert(ByVal Item As DataLLMSG)
        Try
            SyncLock InputBuffer
                InputBuffer.Enqueue(Item)
            End SyncLock
            DLLSignal.Set() ' set di thread, set di thread would ya

        Catch Exp As Exception
            subNetErrorTrigger("Error In InputBufferInsert: " & Exp.ToString, 0)
        End Try
    End Sub

#End Region

    Public Function Name()
        Return NameIdentifier
    End Function


    ''' <summary>
    ''' Errors go to the network layer; if that call throws, the error falls back to the console so
    ''' reporting never throws itself.
    ''' </summary>
    Friend Sub subNetErrorTrigger(ByVal MsgDesc As String, ByVal ErrorCode As Integer)
        Try
            netLayer.MSGTypeErrorTrigger(MsgDesc, ErrorCode)
        Catch Exp As Exception
            Console.WriteLine("Error In subNetErrorTrigger: " & Exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Drains the whole input queue, holding the lock only for each dequeue so producers are not
    ''' blocked while frames are matched. Returns True if any frame was handled, or after an
    ''' exception, so ProcessDLL loops again without waiting.
    ''' </summary>
    Public Function ProcessIncomingMsg() As Boolean
        Dim ProcessStatus As Boolean = False
        Dim CollectionObject As DataLLMessageCollection
        Dim incomingMsg As DataLLMSG
        Try
            Do
                SyncLock InputBuffer
                    If InputBuffer.Count = 0 Then Exit Do
                    incomingMsg = InputBuffer.Dequeue
                    If inputBufferDequeueCount >= 1000 Then InputBuffer.TrimExcess() : inputBufferDequeueCount = 0
                End SyncLock
                ProcessStatus = True
                CollectionObject = ShouldIRaiseMessageEvent(incomingMsg)
                If Not IsNothing(CollectionObject) Then
                    ' Partly answered collections are held back until their last reply arrives.
                    If CollectionObject.IsCompleted Then
                        CollectionObject.IsSuccessful = True
                        netLayer.ProcessIncomingMessage(CollectionObject)
                    End If
                End If
            Loop
        Catch Exp As Exception
            subNetErrorTrigger("Error In IncomingMSGTask: " & Exp.ToString, 0)
            ProcessStatus = True
        End Try

        Return ProcessStatus
    End Function
    ''' <summary>
    ''' Counts down over the items queued at entry, sending at most one per pass. Collections
    ''' without expected replies are sent back to back, but after a reply-expecting one is added,
    ''' the next pass returns False and leaves the rest queued.
    ''' </summary>
    Public Function ProcessOutgoingMsg() As Boolean
        Dim ProcessStatus As Boolean = False
        Dim TryingOutput As Boolean
        Dim counter As Integer
        Dim CollectionObject As DataLLMessageCollection
        Dim sendaddress As LumaCanAddress
        Try
            ' side effects:
            'retrytimeout
            'objsubnetparent.setgetIdleTime

            SyncLock OutputBlocker
                ' if waitingoutstandingmsg has a bigmesssage, we don't want to process output.
                For counter = OutputBuffer.Count - 1 To 0 Step -1
                    ProcessStatus = True
                    SyncLock WaitingOutstandingMSG
                        ' Returning False lets ProcessDLL fall through to the retry check and then
                        ' wait.
                        If WaitingOutstandingMSG.Count >= 1 Then
                            ProcessStatus = False
                            Return ProcessStatus
                        End If
                    End SyncLock
                    ' begin reducing outputbuffer messages
                    SyncLock OutputBuffer
                        If OutputBuffer.Count > 0 Then
                            ' so a transmittioncontrol message comes...
                            ' if I can't acquire the stack, let the message go back in the queue and exit.
                            ' The key is to get the control message into here without doing a bunch of bad stuff behind the external callers back.
                            ' if this starts bombing frames then it will be a problem.
                            If Not objsubnetparent.Lock_Stack(Me, OutputBuffer.ElementAt(0), 50) Then
                                ProcessStatus = False
                                Return ProcessStatus
                            End If

                            CollectionObject = OutputBuffer.Dequeue
                            If outputBufferDequeueCount >= 1000 Then OutputBuffer.TrimExcess() : outputBufferDequeueCount = 0
                        Else
                            CollectionObject = Nothing
                        End If
                    End SyncLock

                    TryingOutput = False
                    ' Only collections with expected reply filters are tracked and retried.
                    If Not CollectionObject.expectedReplyFrames Is Nothing Then TryingOutput = True
                    ' critzone 1
                    SyncLock WaitingOutstandingMSG
                        retrytimeout = Nothing
                        objsubnetparent.setgetIdleTime = 500
                        If TryingOutput Then
                            If CollectionObject.outgoingMessageFrames.Count > 0 Then
                                For Each sendaddress In CollectionObject.SG_ReplyAddresses
                                    ' A Noreply collection with reply addresses throws. The Catch
                                    ' below reports it and returns True.
                                    If CollectionObject.G_CollectionMSGType = LumaCANTranslate.MsgTypes.Noreply Then
                                        Throw New Exception("Cannot send a message expecting a reply with 'Don't care'")
                                    End If
                                    sendaddress.LastTimeSent = Date.Now
                                    sendaddress.RetryAttempts = 0
                                Next
                                ' The sign of TimeTowait picks the mode. -300 sets retrytimeout to
                                ' 300 and arms the command-specific timer now. 300 sets
                                ' retrytimeout to 300 but stays idle, so the timer starts only
                                ' when a generic ack or a matching reply arrives. 0 leaves the
                                ' timer unarmed.
                                If CollectionObject.TimeTowait < 0 Then
                                    retrytimeout = -CollectionObject.TimeTowait
                                    setgetRetryFlag = eRetryMode.rmWaitTimeCmdSpecific
                                Else
                                    retrytimeout = CollectionObject.TimeTowait
                                    setgetRetryFlag = eRetryMode.rmWaitIdle
                                End If
                                WaitingOutstandingMSG.Add(CollectionObject)
                            Else
                                Throw New Exception("Malformed outgoing Message")
                            End If
                        End If
                        ' Transmits only once the bus has been idle, and does so while holding the
                        ' WaitingOutstandingMSG lock, so matching cannot run meanwhile.
                        WaitForIdleTime()
                        Console.WriteLine("Subnet: {0}", Name)
                        For Each msg As DataLLMSG In CollectionObject.outgoingMessageFrames
                            objsubnetparent.transmit(msg)
                        Next
                    End SyncLock
                    ' Fire-and-forget collections release the stack lock at once. Reply-expecting
                    ' ones keep it until they complete or fail, and tell the parent to watch
                    ' retries.
                    If TryingOutput = False Then
                        objsubnetparent.Unlock_Stack(Me, "ProcessOutgoingMsg line 421")
                    Else : objsubnetparent.setgetIsWatchingRetries = True
                    End If
                Next
            End SyncLock

        Catch Exp As Exception
            subNetErrorTrigger("Error In ProcessOutgoingMsg: " & Exp.ToString, 0)
            ProcessStatus = True
        End Try
        Return ProcessStatus
    End Function
    ''' <summary>
    ''' Polls every 2 ms until the physical layer reports bus idle time above 2.
    ''' </summary>
    Private Sub WaitForIdleTime()
        Try
            While objsubnetparent.PhysicalLayer.GetBusIdleTime <= 2
                Thread.Sleep(2)
            End While
        Catch fatal As Exception
            subNetErrorTrigger("Error In WaitForIdleTime: " & fatal.ToString, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Timer callback on a pool thread; setgetRetryFlag's locking makes this safe against the
    ''' worker.
    ''' </summary>
    Private Sub setretrytimeout(ByVal state As Object)
        setgetRetryFlag = eRetryMode.rmTimeout
    End Sub
    ''' <summary>
    ''' Iterates a copy because this method and DidSendTransmition remove entries from
    ''' WaitingOutstandingMSG during the loop. Returns True when something was completed or failed.
    ''' </summary>
    Private Function executeoutstanding() As Boolean
        Dim ProcessStatus As Boolean = False
        Dim SuccessMsg As String
        Dim MsgCopy As List(Of DataLLMessageCollection)
        Try
            SyncLock WaitingOutstandingMSG
                MsgCopy = New List(Of DataLLMessageCollection)
                MsgCopy.AddRange(WaitingOutstandingMSG)
                For Each BigMSG As DataLLMessageCollection In MsgCopy
                    ' A collection expecting no replies is finished as successful and flagged with
                    ' UnknownResponseTimeout, then the stack lock is released.
                    If BigMSG.NumberOfRepliesExpected = 0 Then
                        WaitingOutstandingMSG.Remove(BigMSG)
                        BigMSG.IsSuccessful = True
                        BigMSG.UnknownResponseTimeout = True ' Kernel -to-> system needs to know to begin their own exception handling if they care about the unresponsive nodes
                        netLayer.ProcessIncomingMessage(BigMSG) ' I want to see no network requests trapped in the network layer when they failed.
                        ProcessStatus = True
                        Try
                            objsubnetparent.Unlock_Stack(Me, "executeoutstanding line 470")
                            Continue For ' I would like to see them for reading tests.
                        Catch Exp As Exception
                            WaitingOutstandingMSG.Clear()
                            SuccessMsg = "Loop exception: " & BigMSG.GetHashCode & ":" & Me.GetHashCode & ":" & WaitingOutstandingMSG.Count
                            Throw New Exception(SuccessMsg) ' I want to see this exception here scenario we throw a second exception in ProcessDLL Thread crash
                        End Try
                    End If
                    ' Only ReplyExpected collections are resent. The first frame's destination
                    ' type picks the strategy: unicast and both broadcast kinds use the
                    ' collection-wide counters, and multicast uses per-address counters.
                    Select Case BigMSG.G_CollectionMSGType
                        Case LumaCANTranslate.MsgTypes.ReplyExpected
                            Select Case BigMSG.outgoingMessageFrames(0).Destination.AddressType
                                Case LumaCanAddress.AddressTypes.Unicast
                                    SendGenericRetry(BigMSG)
                                Case LumaCanAddress.AddressTypes.MultiCast
                                    SendUniMultiRetry(BigMSG)
                                Case LumaCanAddress.AddressTypes.AllBroadCast
                                    SendBroadCastRetry(BigMSG)
                                Case LumaCanAddress.AddressTypes.SubnetBroadCast ' subnet broadcast is a dump accept-anything thing
                                    SendBroadCastRetry(BigMSG)
                                Case Else
                            End Select
                    End Select
                Next
            End SyncLock
        Catch Exp As Exception
            subNetErrorTrigger("Error In executeoutstanding: " & Exp.ToString, 0)
            ProcessStatus = True
        Finally
            ' Whatever happened, the state returns to idle and the timer is disarmed, so another
            ' retry pass needs a new move to rmTimeout.
            setgetRetryFlag = eRetryMode.rmWaitIdle
        End Try
        Return ProcessStatus
    End Function
    ''' <summary>
    ''' Returns True if the frames were sent again. Returns False when retries are used up, after
    ''' failing the collection, or on error.
    ''' </summary>
    Private Function DidSendTransmition(ByVal ob As DataLLMessageCollection, ByVal LastTimeSent As Date, ByVal RetryAttempts As Integer) As Boolean
        Try
            Dim ExpireTime As Date = LastTimeSent
            ExpireTime = ExpireTime + New TimeSpan(0, 0, 3)
            ' With the limit at 2 and a counter starting at 0: the first timeout resends (0), the
            ' second resends (1), and the third finds 2 >= 2, so the collection is failed.
            If RetryAttempts >= setretryattempts Then ' if we've tried it while and gotten nothing...timeout and exit!
                objsubnetparent.Unlock_Stack(Me, "DidSendTransmition 514")
                WaitingOutstandingMSG.Remove(ob)
                Dim id As String = ""
                For Each Frm As DataLLMSG In ob.outgoingMessageFrames
                    id = Frm.Source.Subnet & ":" & Frm.Source.NodeId
                    Exit For
                Next
                ob.IsSuccessful = False
                netLayer.ProcessIncomingMessage(ob) ' I want to see no network requests trapped in the network layer when they failed.
                Dim IsBroadcastRetry As Boolean = False
                ' A single unicast NODE___ID_QUERY_ frame that gets no answer is failed without an
                ' error report.
                If ob.outgoingMessageFrames.Length = 1 AndAlso (ob.outgoingMessageFrames(0).Destination.AddressType = LumaCanAddress.AddressTypes.Unicast And _
                    ob.outgoingMessageFrames(0).G_Command = DataLLMSG.t_Command.NODE___ID_QUERY_) Then
                    IsBroadcastRetry = True
                End If
                If Not IsBroadcastRetry Then
                    subNetErrorTrigger(" Max retry attempts exceeded...message considered lost. Sent by: " & id & _
                                   ". Message collection: " & ob.ToString, 0)
                End If
                ' The stack lock was just released, so wake the worker if output is waiting.
                If OutputBuffer.Count > 0 Then DLLSignal.Set()
                Return False
            End If
            ' With several reply addresses, each frame is resent to every address that has not yet
            ' responded. The destination is restored after each transmit because the frames stay
            ' in the collection.
            If ob.SG_ReplyAddresses.Count > 1 Then
                For Each exp As DataLLFilter In ob.expectedReplyFrames
                    For Each repadd As LumaCanAddress In exp.ExpectedReplies
                        If Not multiRetrySent AndAlso Not exp.HasResponded(repadd) Then
                            For Each eachFrame As DataLLMSG In ob.outgoingMessageFrames
                                Dim origDest As LumaCanAddress = eachFrame.Destination
                                eachFrame.Destination = repadd
                                objsubnetparent.transmit(eachFrame)
                                eachFrame.Destination = origDest
                            Next
                        End If
                    Next
                Next
            Else
                ' With one reply address or none, the frames are resent unchanged.
                For Each frm As DataLLMSG In ob.outgoingMessageFrames
                    objsubnetparent.transmit(frm)
                Next
            End If

            Return True
        Catch Exp As Exception
            subNetErrorTrigger("Error In DidSendTransmition: " & Exp.ToString, 0)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Uses the collection-wide send time and attempt counter; both advance only when a resend
    ''' actually happened.
    ''' </summary>
    Private Sub SendBroadCastRetry(ByVal ob As DataLLMessageCollection)
        Try
            If DidSendTransmition(ob, ob.GlobalTimeSent, ob.GlobalRetryAttempts) Then
                ob.GlobalTimeSent = Date.Now
                ob.GlobalRetryAttempts = System.Threading.Interlocked.Increment(ob.GlobalRetryAttempts)
            End If
        Catch Exp As Exception
            subNetErrorTrigger("Error In SendBroadCastRetry: " & Exp.ToString, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Same counters and logic as SendBroadCastRetry; used for unicast and as the fallback when
    ''' there are no reply addresses.
    ''' </summary>
    Private Sub SendGenericRetry(ByVal ob As DataLLMessageCollection)
        Try
            If DidSendTransmition(ob, ob.GlobalTimeSent, ob.GlobalRetryAttempts) Then
                ob.GlobalTimeSent = Date.Now
                ob.GlobalRetryAttempts = System.Threading.Interlocked.Increment(ob.GlobalRetryAttempts)
            End If
        Catch Exp As Exception
            subNetErrorTrigger("Error In SendGenericRetry: " & Exp.ToString, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Tracks send time and attempts per reply address, so each address has its own retry limit.
    ''' </summary>
    Private Sub SendUniMultiRetry(ByVal ob As DataLLMessageCollection)
        Try
            If ob.SG_ReplyAddresses.Count = 0 Then
                SendGenericRetry(ob)
                Exit Sub
            End If
            ' here check each expected reply node to see if it's lastime sent is greater than x.
            ' then we check if that node has responded.
            For Each Add As LumaCanAddress In ob.SG_ReplyAddresses
                ' Raises the parent's idle time for the next attempt: an address at 0 attempts
                ' gives 1, so 5000; at 1 gives 2, so 10000; other values leave it as is.
                System.Threading.Interlocked.Exchange(objsubnetparent.setgetIdleTime, IncreaseIdleTime(objsubnetparent.setgetIdleTime, Add.RetryAttempts + 1))
                If DidSendTransmition(ob, Add.LastTimeSent, Add.RetryAttempts) Then
                    Add.LastTimeSent = Date.Now
                    Add.RetryAttempts = System.Threading.Interlocked.Increment(Add.RetryAttempts)
                    multiRetrySent = True
                    ' On reaching the second attempt, sends a warning naming the first expected
                    ' reply node.
                    If Add.RetryAttempts = 2 Then
                        Dim id As String = ""
                        Dim commandName As String = ""
                        For Each Frm As DataLLMSG In ob.outgoingMessageFrames
                            id = Frm.Source.Subnet & ":" & Frm.Source.NodeId
                            commandName = Frm.G_Command.ToString
                            Exit For
                        Next
                        netLayer.SendLumicanWarning("Second retry attempt.   Sent by: " & id & _
                                            ". Message type: " & commandName & _
                                            ". Message collection: " & ob.ToString & ". Expected Reply Node: " & ob.expectedReplyFrames(0).ExpectedReplies(0).NodeId)
                    End If
                ElseIf Not WaitingOutstandingMSG.Contains(ob) Then
                    Exit For
                End If
            Next
        Catch Exp As Exception
            subNetErrorTrigger("Error In SendUniMultiRetry: " & Exp.ToString, 0)
        Finally
            multiRetrySent = False
        End Try
    End Sub
    ''' <summary>
    ''' Maps attempt number 1 to 5000 and 2 to 10000, and returns the given value for any other
    ''' number.
    ''' </summary>
    Private Function IncreaseIdleTime(ByVal IdleTime As Integer, ByVal RetryAttempts As Integer) As Integer
        Try
            If RetryAttempts = 1 Then
                IdleTime = 5000
            ElseIf RetryAttempts = 2 Then
                IdleTime = 10000
            End If
            Return IdleTime
        Catch Exp As Exception
            subNetErrorTrigger("Error In IncrementIdleTime: " & Exp.ToString, 0)
        End Try
        Return Nothing
    End Function
#Region "Enumerations"
    ''' <summary>
    ''' rmIdleTimeout is only a request to setgetRetryFlag and is never stored as the current state.
    ''' </summary>
    Public Enum eRetryMode
        rmWaitIdle = 0
        rmWaitTimeGenack = 1 ' you're forcing a message collection to wait for a spesific time
        rmWaitTimeCmdSpecific = 2
        rmTimeout = 3
        rmIdleTimeout = 4
    End Enum
#End Region
End Class
