Imports ManagedLumaCANWrapper

Namespace PhysicalLayer
''' <summary>
''' Provides access to the CAN bus via a card connected to a USB port over virtual serial port
''' </summary>
''' <remarks>
''' Implements <see cref="IPhysical">IPhysical</see>
''' </remarks>
Public Class Serial
    Implements IPhysical

    ''' <summary>
    ''' Stores data regarding a serial message after it is parsed
    ''' </summary>
    ''' <remarks>
    ''' Only this class has access to this structure
    ''' </remarks>
    Private Structure ReceivedDatagram
        ''' <summary>
        ''' Type of the <see cref="ReceivedDatagram">ReceivedDatagram</see>
        ''' </summary>
        Public Type As Byte
        ''' <summary>
        ''' Sequence of the <see cref="ReceivedDatagram">ReceivedDatagram</see>
        ''' </summary>
        Public Sequence As Byte
        ''' <summary>
        ''' Size of the <see cref="ReceivedDatagram">ReceivedDatagram</see>
        ''' </summary>
        Public Size As Byte
        ''' <summary>
        ''' Payload of the <see cref="ReceivedDatagram">ReceivedDatagram</see>.
        ''' </summary>
        ''' <remarks>
        ''' The CAN identifier is the first four bytes and the first byte is the LSB.
        ''' The remaining bytes are the message body
        ''' </remarks>
        Public Payload As List(Of Byte)
    End Structure


    ' Communications object
    Private Shared netLayer As NetworkLayer = NetworkLayer.GetObject()

    ' Protocol bytes and datagram types
    Private Const STP As Byte = 153
    Private Const SUBSTITUTE As Byte = 102
    Private Const TYPE_DATA As Byte = 0
    Private Const TYPE_ACK As Byte = 1
    Private Const TYPE_VER_REQ As Byte = 2
    Private Const TYPE_ALARM As Byte = 4

    ' Frame counters
    Public receivedFrameCount As Long
    Public sentFrameCount As Long

    ' The DTR-based state machine state variable
    Private Enum SerialParsingState
        TypeExpected
        SequenceExpected
        SizeExpected
        DataExpected
        ChecksumExpected
        EndOfTransmission
    End Enum
    ' State variables used to facilitate DTR state machine operation. Only this class has access
    Private Shared currentSerialParseState As SerialParsingState
    Private Shared currentReceivedDatagram As ReceivedDatagram
    Private Shared bytesReceivedQueue As New Queue(Of Byte)
    Private stopwatch As New Stopwatch() ' note: stopwatch is started in constructor
    Private Shared objSingle As Serial
    Private Shared WithEvents SerialPortInstance As System.IO.Ports.SerialPort
    Private Shared CanTranslatorVersion As String
    Private Shared calculatedChecksum As Int32 = 0
    Private Shared substituteFound As Boolean = False
    Private Shared dataByteCount As Int32 = 0
    Public Shared Sub SerialErrorReceivedEventHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles SerialPortInstance.ErrorReceived
        If e.EventType = IO.Ports.SerialError.Overrun Then
            ' No action is taken else the PC drops the CAN Node when high bit traffic is applied.
            ' Serial Data Rate is severe high when compared to CAN bus data rate
        End If
    End Sub
    Private Shared ISCreated As Boolean = False

    Private Shared lockObject As New Object
    Private Shared writeLock As New Object
    Private Shared waitObj As New System.Threading.AutoResetEvent(False)
    Private consumerThread As System.Threading.Thread
    Private producerThread As System.Threading.Thread

    ' Parameters to simulate FG Override feature
    Private lastIdent As Int32
    Private lastMessage As New List(Of Byte)


    Public Event NewMessageArrival As NewMessageArrivalEventHandler Implements IPhysical.NewMessageArrival
    Public Event CanStackError(ByVal Message As String, ByVal Severity As Int32) Implements IPhysical.CanStackError
    Public Event Peek(ByVal Identifier As Int32, Message As Byte()) Implements IPhysical.Peek

    Private Shared dequeueCount As Integer = 0


#Region "High Level Functions"

    Private Sub New()
        Dim ary() As String = System.IO.Ports.SerialPort.GetPortNames()
        If ary.Length = 0 Then Throw New Exception("No serial ports available")

        currentSerialParseState = SerialParsingState.EndOfTransmission
        ' Initialize serial port
        InitializeSerialPort()

        ' Start tick counter
        stopwatch.Start()

        ' Producer thread reads from serial port and forwards data to ring buffer (contained in bytesReceivedQueue queue)
        ' Consumer thread reads from ring buffer and parses messages.  Informs other layers of messages via an event
        consumerThread = New Threading.Thread(AddressOf Consumer)
        consumerThread.IsBackground = True
        consumerThread.Start()

        producerThread = New Threading.Thread(AddressOf Producer)
        producerThread.IsBackground = True
        ' Highest priority keeps the reader draining the port ahead of parsing, because the serial
        ' data rate is far above the CAN rate.
        producerThread.Priority = Threading.ThreadPriority.Highest
        producerThread.Start()
    End Sub

    Public Shared Function GetObject() As Serial
        If ISCreated = False Then
            currentReceivedDatagram.Payload = New List(Of Byte)
            objSingle = New Serial()
            ISCreated = True
        End If

        Return objSingle
    End Function

    ''' Initializes the serial port for CAN communication
    Private Sub InitializeSerialPort()
        Try
            SerialPortInstance = New System.IO.Ports.SerialPort()

            ' Populate serial port parameters
            SerialPortInstance.PortName = "COM3"
            SerialPortInstance.BaudRate = 115200
            SerialPortInstance.Parity = System.IO.Ports.Parity.None
            SerialPortInstance.DataBits = 8
            SerialPortInstance.StopBits = System.IO.Ports.StopBits.Two
            SerialPortInstance.Handshake = System.IO.Ports.Handshake.None
            SerialPortInstance.ReadTimeout = 500
            SerialPortInstance.WriteTimeout = 500

            ' Open serial port
            SerialPortInstance.Open()
        Catch ex As System.IO.IOException
            RaiseEvent CanStackError("Error opening serial port for CAN communication: " & ex.Message, 0)
            SerialPortInstance = Nothing
            Throw New Exception("Error opening serial port for CAN communication: " & ex.Message, ex)
        End Try
    End Sub
#End Region

#Region "Producer / Consumer Threads"

    ''' Continuously reads and enqueues all data available on the serial port
    Private Sub Producer()     ' producer thread (reads and enqueues bytes immediately from serial port)

        System.Threading.Thread.CurrentThread.Name = "PrinoNo.Serial.Producer() thread (Id:" & System.Threading.Thread.CurrentThread.ManagedThreadId & ")"

        While True
            Try

                Dim bytesAvailable As Integer
                Dim dataRead(32) As Byte
                ' ReadByte blocks until a byte arrives or the 500 ms ReadTimeout expires. The
                ' timeout exception is swallowed below and the loop waits again.
                dataRead(0) = Convert.ToByte(SerialPortInstance.ReadByte)
                ' Get the number of bytes available 
                bytesAvailable = SerialPortInstance.BytesToRead
                ' The first byte already sits in index 0, so at most 31 more are read. That is 32
                ' bytes, which stays within dataRead(32).
                If bytesAvailable > 31 Then bytesAvailable = 31   ' !-- Buffer runs out of memory
                ' Read all bytes into the byte array
                If bytesAvailable > 0 Then bytesAvailable = SerialPortInstance.Read(dataRead, 1, bytesAvailable)

                ' Enqueue the bytes available
                SyncLock lockObject
                    ' The upper bound is inclusive because index 0 holds the byte from ReadByte.
                    ' With bytesAvailable = 3, four bytes are enqueued.
                    For index As Integer = 0 To bytesAvailable
                        bytesReceivedQueue.Enqueue(dataRead(index))
                    Next index
                End SyncLock
                ' This event signals that bytes are available in the buffer
                waitObj.Set()

            Catch ex As Threading.ThreadAbortException
                Exit While
            Catch ex As TimeoutException

            Catch ex As Exception
                RaiseEvent CanStackError("Error Serial.Producer(): " & ex.Message, 0)
                Exit While
            End Try
        End While
    End Sub

    ''' Dequeues bytes sequentially and parses them into messages.  This thread can block.
    Private Sub Consumer()
        Static lastMessageSequence As Integer = -1
        Threading.Thread.CurrentThread.Name = "PrinoNo.Serial.Consumer() thread"

        While True
            Try

                ' Consumer thread assembles packets from the data bytes read
                ' Wait for bytes to become available
                waitObj.WaitOne()

                ' Parse all available bytes into packets
                Dim myBytesReceivedArray As List(Of Byte)
                SyncLock lockObject
                    myBytesReceivedArray = New List(Of Byte)
                    While bytesReceivedQueue.Count > 0
                        myBytesReceivedArray.Add(bytesReceivedQueue.Dequeue)

                        dequeueCount += 1
                        ' Shrinks the queue's storage every 1000 dequeues after bursts, since
                        ' Queue does not release capacity by itself.
                        If dequeueCount >= 1000 Then
                            bytesReceivedQueue.TrimExcess()
                            dequeueCount = 0
                        End If

                    End While
                End SyncLock

                For Each Datum In myBytesReceivedArray
                    ' Check for a new datagram starting
                    If Datum = &H99 Then
                        currentReceivedDatagram.Payload.Clear()
                        currentSerialParseState = SerialParsingState.TypeExpected
                    ElseIf Datum = &H66 Then
                        substituteFound = True
                    Else
                        'If the substitute byte was found, drop it and decrement the byte following it 
                        If substituteFound Then
                            substituteFound = False
                            Datum -= 1
                        End If
                        Select Case currentSerialParseState
                            ' Bytes outside a frame, other than 0x99 and 0x66, are reported as
                            ' parse errors. Parsing starts in this state, so anything received
                            ' before the first start byte is reported too.
                            Case SerialParsingState.EndOfTransmission
                                RaiseEvent CanStackError("Serial Parsing Error", 1)
                            Case SerialParsingState.TypeExpected
                                ' Save type
                                currentReceivedDatagram.Type = Datum
                                ' Set next state variable
                                currentSerialParseState = SerialParsingState.SequenceExpected
                            Case SerialParsingState.SequenceExpected
                                ' Save sequence
                                currentReceivedDatagram.Sequence = Datum
                                ' Set next state variable
                                currentSerialParseState = SerialParsingState.SizeExpected
                            Case SerialParsingState.SizeExpected
                                ' Save size
                                currentReceivedDatagram.Size = Datum
                                ' Set next state variable
                                If currentReceivedDatagram.Size = 0 Then
                                    ' Size 0 skips the data state. Acknowledgements and version
                                    ' requests are framed this way, with checksum 0.
                                    currentSerialParseState = SerialParsingState.ChecksumExpected
                                Else
                                    currentSerialParseState = SerialParsingState.DataExpected
                                End If
                                'Reset the calculated checksum and data byte count
                                calculatedChecksum = 0
                                dataByteCount = 0
                            Case SerialParsingState.DataExpected
                                'Update the calculated checksum
                                calculatedChecksum += Datum
                                ' Save data byte
                                currentReceivedDatagram.Payload.Add(Datum)
                                'Increment the byte count
                                dataByteCount += 1
                                'Check to see if this is the last data byte
                                If dataByteCount = currentReceivedDatagram.Size Then _
                                currentSerialParseState = SerialParsingState.ChecksumExpected
                            Case SerialParsingState.ChecksumExpected
                                ' Mask the calculated checksum to keep from exceeding one byte
                                calculatedChecksum = calculatedChecksum And &HFF

                                ' Valid message received (Verify checksum)
                                If Datum = calculatedChecksum Then
                                    If currentReceivedDatagram.Type = 4 Then 'alarm TYPE_ALARM
                                        ' Payload(1) requires at least two payload bytes in an
                                        ' alarm frame.
                                        netLayer.SendLumicanWarning("Serial.Consumer()" & "warning.  TYPE_ALARM buffer overflow. " _
                                            & "currentReceivedDatagram.Payload(1) = " & currentReceivedDatagram.Payload(1))
                                    End If

                                    ' Version Request Response ('x20' is expected version or greater)
                                    If currentReceivedDatagram.Type = 2 Then 'version response TYPE_VER_REQ
                                        Dim value() As Byte
                                        ' Version buffer overflow condition
                                        If currentReceivedDatagram.Payload.Item(1) = 48 Then 'Version is 0.x.x
                                            Dim Data(3) As Byte
                                            Data(0) = currentReceivedDatagram.Payload.Item(1)
                                            Data(1) = currentReceivedDatagram.Payload.Item(2)
                                            Data(2) = currentReceivedDatagram.Payload.Item(3)
                                            Data(3) = currentReceivedDatagram.Payload.Item(4)
                                            value = Data
                                        Else 'Version is x.x.x
                                            Dim Data(4) As Byte
                                            Data(0) = currentReceivedDatagram.Payload.Item(0)
                                            Data(1) = currentReceivedDatagram.Payload.Item(1)
                                            Data(2) = currentReceivedDatagram.Payload.Item(2)
                                            Data(3) = currentReceivedDatagram.Payload.Item(3)
                                            Data(4) = currentReceivedDatagram.Payload.Item(4)
                                            value = Data
                                        End If
                                        'Data from bytes to ASCII string
                                        CanTranslatorVersion = System.Text.Encoding.ASCII.GetString(value, 0, value.Count)
                                    End If

                                    ' Message payload and new message event raised for CRC receive messages only (not for VER_REQ, ACK etc...)
                                    If currentReceivedDatagram.Type = TYPE_DATA Then

                                        'Only a data type has ID and the body of the message therefore an area of memory is only initialised and populated for this datagram type
                                        Dim IdentifierBytes(4) As Byte
                                        Dim Identifier As Int32
                                        Dim Body As New List(Of Byte)

                                        ' Verify sequence (incremented from previous to current, or else rolled over from 63->0)
                                        If lastMessageSequence = -1 Then
                                            lastMessageSequence = currentReceivedDatagram.Sequence
                                        Else
                                            If lastMessageSequence = 63 Then
                                                lastMessageSequence = 0
                                            Else
                                                lastMessageSequence = lastMessageSequence + 1
                                            End If
                                        End If

                                        ' Sequence error if computed squence does not match datagram sequence
                                        If lastMessageSequence <> currentReceivedDatagram.Sequence Then
                                            RaiseEvent CanStackError("Sequence Parsing Error", 1)
                                        End If

                                        'set the sequence number for the continuing message
                                        lastMessageSequence = currentReceivedDatagram.Sequence

                                        ' Identifier extraction from Payload (first four bytes)
                                        If currentReceivedDatagram.Payload.Count < 4 Then
                                            RaiseEvent CanStackError("Invalid message received on serial port...discarding", 1)
                                            currentSerialParseState = SerialParsingState.EndOfTransmission
                                            Continue For
                                        End If

                                        ' Get CAN identifier
                                        IdentifierBytes(0) = currentReceivedDatagram.Payload(0)
                                        IdentifierBytes(1) = currentReceivedDatagram.Payload(1)
                                        IdentifierBytes(2) = currentReceivedDatagram.Payload(2)
                                        IdentifierBytes(3) = currentReceivedDatagram.Payload(3)
                                        ' The identifier is little-endian, as the payload rule
                                        ' requires. For example, 0x18FF1234 arrives as 34 12 FF
                                        ' 18. BitConverter uses the machine's byte order.
                                        Identifier = BitConverter.ToInt32(IdentifierBytes, 0)
                                        ' Get message body
                                        Body = New List(Of Byte)(currentReceivedDatagram.Payload)
                                        Body.RemoveRange(0, 4)

                                        'New message received confirmation for bus idle time count
                                        LastTime = GetCurrent_Time
                                        ' Inform users that a new message has arrived
                                        RaiseEvent NewMessageArrival(Identifier, Body.ToArray)
                                        lastIdent = Identifier
                                        lastMessage = Body
                                        ' Send acknowledgement to node
                                        SendAcknowledgement()
                                        receivedFrameCount += 1
                                    End If

                                Else
                                    RaiseEvent CanStackError("Serial Checksum Error", 1)
                                End If

                                ' Set next state variable
                                currentSerialParseState = SerialParsingState.EndOfTransmission

                        End Select
                    End If
                Next Datum

            Catch ex As Threading.ThreadAbortException
                Exit While
            Catch ex As Exception
                RaiseEvent CanStackError("Error Serial.Consumer(): " & ex.ToString, 0)
            End Try
        End While
    End Sub

#End Region

#Region "Public Methods"

    Public Sub ExecuteMsg(Identifier As Integer, Message() As Byte, Optional BodLength As Int32 = 8) Implements IPhysical.ExecuteMsg
        Try

            ' Sends a packet from PC to CAN Translator 

            ' Serialize message
            Dim myBytes As List(Of Byte) = GetSerialPacket(Identifier, Message, BodLength)

            ' New message received confirmation for bus idle time count
            LastTime = GetCurrent_Time
            ' Set transmition buffer and send
            Dim transmitionBytes() As Byte = myBytes.ToArray()
            SyncLock writeLock
                SerialPortInstance.Write(transmitionBytes, 0, transmitionBytes.Length)
            End SyncLock
            sentFrameCount += 1

        Catch ex As System.IO.IOException
            RaiseEvent CanStackError("Error transmitting data over serial: " & ex.Message, 0)
        Catch ex As Exception
            RaiseEvent CanStackError("Error in PrinoNo stack: " & ex.ToString(), 0)
        End Try

    End Sub
    Friend Shared Function GetSerialPacket(Identifier As Integer, Message() As Byte, BodLength As Int32) As List(Of Byte)

        ' Ensure that the message array has the body length
        ReDim Preserve Message(BodLength - 1)

        Dim ByteList As New List(Of Byte)

        ' New message transmission
        ByteList.Add(&H99)

        ' Message type
        ByteList.Add(TYPE_DATA)

        ' Sequence count
        ByteList.Add(0)

        ' Size --- we must add four to represent the length of 32-bit integer we will add later in the header
        ByteList.Add(Message.Length + 4)

        ' Identifier
        Dim Ident_byte() As Byte = BitConverter.GetBytes(Identifier)
        Dim Checksum As Int32 = 0
        For Each Datum In Ident_byte
            ' Substitute byte (for transparency)
            If Datum = &H99 Or Datum = &H66 Then ' if the datum is an STP (&H99) or SUBSTITUTE (&H66) byte, escape it with the SUBSTITUTE byte followed by the byte plus one
                ByteList.Add(&H66)
                ByteList.Add(Datum + 1)
            Else
                ByteList.Add(Datum) ' otherwise add it to the list straight away
            End If
            'Keep checksum
            Checksum += Datum
        Next Datum

        ' Message body
        For Counter1 As Integer = 0 To Message.Length - 1

            ' Substitute byte (for transparency)
            If Message(Counter1) = &H99 Or Message(Counter1) = &H66 Then
                ByteList.Add(&H66)
                ByteList.Add(Message(Counter1) + 1)
            Else
                ByteList.Add(Message(Counter1))
            End If
            'Keep checksum
            Checksum += Message(Counter1)
        Next Counter1

        'Calculate and add the checksum
        'Mask the calculated checksum to keep from exceeding one byte
        Checksum = Checksum And &HFF
        ' The checksum itself is escaped like a data byte so it is never read as a start byte.
        If (Checksum = &H99) Or (Checksum = &H66) Then
            ByteList.Add(&H66)
            ByteList.Add(Checksum + 1)
        Else
            ByteList.Add(Checksum)
        End If

        Return ByteList
    End Function
    Friend Shared Function SendVersionRequest() As String
        ' Serialize message
        Dim myBytes As New List(Of Byte)

        ' New message transmission
        myBytes.Add(&H99)

        ' Message type
        myBytes.Add(TYPE_VER_REQ)

        ' Sequence count
        myBytes.Add(0)

        ' Size
        myBytes.Add(0)

        ' Checksum
        myBytes.Add(0)

        ' Set transmition buffer and send
        Dim transmitionBytes() As Byte = myBytes.ToArray()
        SyncLock writeLock
            SerialPortInstance.Write(transmitionBytes, 0, transmitionBytes.Length)
        End SyncLock
        ' The reply is parsed on the consumer thread, and this only waits 50 ms. If the reply has
        ' not been parsed by then, the previously stored version, or Nothing, is returned.
        Threading.Thread.Sleep(50)
        Return CanTranslatorVersion
    End Function
    Private Shared Sub SendAcknowledgement()
        ' Generic message data
        Dim Message(4) As Byte

        ' New message
        Message(0) = &H99

        ' Message type
        Message(1) = TYPE_ACK

        ' Message sequence
        Message(2) = currentReceivedDatagram.Sequence

        ' Size
        Message(3) = 0

        ' Checksum
        Message(4) = 0

        ' Send acknowledgment
        SyncLock writeLock
            SerialPortInstance.Write(Message, 0, 5)
        End SyncLock
    End Sub

#End Region

#Region "Idle Bus Mechanism"

    Private My_lasttime As Int64
    Private time_lock As New Object

    Private Property LastTime() As Int64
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

    Public ReadOnly Property GetBusIdleTime() As Int64 Implements IPhysical.GetBusIdleTime
        Get
            Try
                Dim currentTime As Long
                SyncLock lkBusIdleCall
                    currentTime = GetCurrent_Time
                    'If Bus is idle Atleast oneatime, then return the LastMsgReceived Time
                    If LastTime = 0 Then
                        LastTime = currentTime
                        Return 0
                    Else
                        Return currentTime - LastTime
                    End If
                End SyncLock
            Catch ex As Exception
                RaiseEvent CanStackError("Error In GetBusIdleTime(): " & ex.ToString, 2)
                Return 0
            End Try
        End Get
    End Property
    Private lkBusIdleCall As New Object

    Public ReadOnly Property GetCurrent_Time() As Int64 Implements IPhysical.GetCurrent_Time
        Get
            'synchronised to locked serial object else not
            If Not objSingle Is Nothing Then
                SyncLock time_lock 'time lock is necessary because the property is accessed on more than one thread
                    Return stopwatch.ElapsedMilliseconds
                End SyncLock
            Else

                RaiseEvent CanStackError("Error In GetBusIdleTime", 2)
            End If
        End Get
    End Property
#End Region

#Region "Close Serial Port Method"

    Public Sub CloseSerialPort()
        If Not SerialPortInstance Is Nothing Then
            ' Both threads are stopped before the port closes, so neither is using it when Close
            ' runs. Each thread's loop exits on ThreadAbortException.
            consumerThread.Abort()
            consumerThread.Join()
            producerThread.Abort()
            producerThread.Join()
            SerialPortInstance.Close()
            ISCreated = False
        End If
    End Sub

#End Region

End Class
End Namespace
