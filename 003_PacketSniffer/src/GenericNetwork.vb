''' <summary>
''' Provides a base component for a packet network. Packets go into rxque through SendPacketToQueue,
''' and ProcTimer drains that queue every 10 ms on the parent form's thread through checkque.
''' ProcessPacket then discovers nodes by SourceID, shows each packet to every node and queues it on
''' the shared eL3_packetque. The shared Process_L3 turns that queue, and the node-list and
''' node-update flags of every network in Networks, into the L3 events. Subclasses supply the
''' transport by overriding rxchar, DoWork, FlushTX, getNode and getPacket.
''' </summary>
Public Class GenericNetwork
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Site.Name is set only after the two Add calls, because Add is what assigns Site; before that
    ''' Site is Nothing. The Site setter runs on each Add, so Parent can be picked up from the
    ''' caller's container.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer, ByVal nme As String)
        Me.New()
        name = nme
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
        Networks.Add(Me)
        Site.Name = nme
        RaiseEvent eL3_network_change(Me)
    End Sub

    Private Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        RaiseEvent eL3_network_change(Me)
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing the components container releases the two timers and the serial port created
        ' into it by InitializeComponent.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.nodealliveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ProcTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        '
        'nodealliveTimer
        '
        Me.nodealliveTimer.Interval = 1000
        '
        'ProcTimer
        '
        Me.ProcTimer.Enabled = True
        Me.ProcTimer.Interval = 10
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 38400
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
    End Sub

#End Region
    Friend WithEvents nodealliveTimer As System.Windows.Forms.Timer
    Friend WithEvents ProcTimer As System.Windows.Forms.Timer
    Public WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker

    Public No_TX As Exception

    ''' <summary>
    ''' Builds a fresh dictionary holding the nodes of every registered network whose name matches,
    ''' so editing the result never changes a network. If two same-named networks share a node_id,
    ''' Dictionary.Add throws ArgumentException.
    ''' </summary>
    Public Overloads Shared ReadOnly Property GenericNodes(ByVal net_name As String) As Dictionary(Of Integer, GenericNode)
        Get
            Dim nodes As New Dictionary(Of Integer, GenericNode)
            For Each nt As GenericNetwork In Networks.Components
                If nt.name = net_name Then
                    For Each node As KeyValuePair(Of Integer, GenericNode) In nt.nodes
                        nodes.Add(node.Key, node.Value)
                    Next
                End If
            Next
            Return nodes
        End Get
    End Property

    ''' <summary>
    ''' The count is narrowed to Int16, so more than 32767 nodes would overflow.
    ''' </summary>
    Public ReadOnly Property nodecount() As Int16
        Get
            Return nodes.Count
        End Get
    End Property

#Region "Component Properties"
    <System.ComponentModel.Category("Component"), System.ComponentModel.Browsable(False), System.ComponentModel.Description("The Parent Form of the control.")> _
    Public Property Parent() As Form
        Get
            Return m_parent
        End Get
        Set(ByVal Value As Form)
            m_parent = Value
        End Set
    End Property

    ''' <summary>
    ''' When a site is assigned, the first component of its container becomes Parent, but only if
    ''' its type is exactly Form. A class derived from Form fails the GetType Is test and leaves
    ''' Parent unchanged.
    ''' </summary>
    Public Overrides Property Site() As System.ComponentModel.ISite
        Get
            Return MyBase.Site
        End Get
        Set(ByVal Value As System.ComponentModel.ISite)
            MyBase.Site = Value
            If Value IsNot Nothing Then 'OK if set happened
                Dim x As System.ComponentModel.IContainer
                x = Value.Container
                If x.Components.Count > 0 Then
                    Dim y As Object
                    y = x.Components.Item(0)
                    If y.GetType Is GetType(System.Windows.Forms.Form) Then
                        m_parent = y
                    End If
                End If
            End If
        End Set
    End Property
#End Region

#Region "Thread Safe Properties"
    ''' <summary>
    ''' Each get and each set takes intmutex on its own. An increment such as breakcount += 1 is
    ''' still two separate locked calls and is not atomic.
    ''' </summary>
    Private i_breakcount As Integer
    Private i_invalidcount As Integer
    Private intmutex As New Object
    Public Property breakcount As Integer
        Get
            SyncLock intmutex
                Return i_breakcount
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock intmutex
                i_breakcount = value
            End SyncLock
        End Set
    End Property

    Public Property invalidcount As Integer
        Get
            SyncLock intmutex 'let any writes complete before reading
                Return i_invalidcount
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            SyncLock intmutex
                i_invalidcount = value
            End SyncLock
        End Set
    End Property

#End Region

    Friend Delegate Sub checkdelegate()
    ''' <summary>
    ''' Trims the shared testque to its newest 1000 packets by dropping the oldest. It then drains
    ''' rxque one packet at a time. The lock is held only for the Dequeue, so ProcessPacket runs
    ''' unlocked and other threads can keep enqueuing. The loop ends once a pass finds the queue
    ''' empty.
    ''' </summary>
    Private Sub m_checkque()
        Dim pkt As GenericPacket
        'First process the Received test Queue
        SyncLock testque
            While testque.Count > 1000
                pkt = testque.Dequeue
            End While
        End SyncLock

        Do
            pkt = Nothing
            SyncLock rxque
                If rxque.Count <> 0 Then
                    pkt = rxque.Dequeue
                End If
            End SyncLock

            If pkt IsNot Nothing Then ProcessPacket(pkt)
        Loop Until pkt Is Nothing

    End Sub

#Region "L3 functions"
    ''' <summary>
    ''' Shared by all networks. ProcessPacket and testmsg fill it, and Process_L3 empties it.
    ''' </summary>
    Shared eL3_packetque As New Queue(Of PacketSniffer.GenericPacket)
    Public Shared testque As New Queue(Of PacketSniffer.GenericPacket)

    ''' <summary>
    ''' Meant to be called periodically by the display side. It raises a begin event, replays every
    ''' queued packet, then raises change events for each network and node, and ends with an end
    ''' event.
    ''' </summary>
    Public Shared Sub Process_L3()
        Dim network As GenericNetwork
        Dim node As GenericNode

        RaiseEvent eL3_beginnetworkupdate()

        Do Until eL3_packetque.Count <= 0
            RaiseEvent eL3_rxpacket(eL3_packetque.Dequeue)
        Loop

        For Each network In Networks.Components
            SyncLock network
                ' Each flag is cleared before its event is raised, so one change produces one
                ' event. The lock on the network is the same SyncLock Me that addnode and delnode
                ' take when setting the flag.
                If network.L3_NodelistChanged Then
                    network.L3_NodelistChanged = False
                    RaiseEvent eL3_nodelistchange(network)
                End If
                For Each node In network.nodes.Values
                    SyncLock node
                        If node.L3_updatenode Then
                            node.L3_updatenode = False
                            RaiseEvent eL3_updatenode(node)
                        End If
                    End SyncLock
                    node.Process_L3()
                Next
            End SyncLock
        Next

        RaiseEvent eL3_endnetworkupdate()
    End Sub

#Region "L3 events"
    Public Shared Event eL3_rxpacket(ByVal packet As GenericPacket)
    Public Shared Event eL3_nodelistchange(ByVal network As GenericNetwork)
    Public Shared Event eL3_updatenode(ByVal node As GenericNode)
    Public Shared Event eL3_beginnetworkupdate()
    Public Shared Event eL3_endnetworkupdate()
    Public Shared Event eL3_network_change(ByVal network As GenericNetwork)
#End Region

    ''' <summary>
    ''' Set by addnode and delnode, and consumed by the shared Process_L3.
    ''' </summary>
    Private L3_NodelistChanged As Boolean

#End Region

    ''' <summary>
    ''' Shared registry of every network built by the public constructor. GenericNodes and
    ''' Process_L3 enumerate it.
    ''' </summary>
    Public Shared Networks As ComponentModel.IContainer = New ComponentModel.Container


    Public Shared Selected_Network As GenericNetwork
    ''' <summary>
    ''' Keyed by node_id, so each network can hold only one node per ID.
    ''' </summary>
    Public nodes As New Dictionary(Of Integer, GenericNode) 'maintains all the nodes of that Network
    Public packetcounter As Long 'This keeps track of how many packets are passing through.

    Protected txque As New Queue(Of GenericPacket) ' one tx queue handles everything
    Protected rxque As New Queue(Of GenericPacket) ' two rx queues, one for serially received, it is dequeued by checkque, other for test packets queued from TX function
    Public nextpacket As GenericPacket ' next packet ready to be transmitted
    Private Shared WithEvents my_inst As GenericNetwork
    Public name As String = "Nothing"
    Public holdnodes As Boolean

    Public state As network_states
    'define the state values
    Public Enum network_states As Integer
        n_unknown
        n_config 'This one is a configuration state
        n_tokenpassing
    End Enum

    Private m_parent As Form
    Public Overrides Function ToString() As String
        Return name
    End Function

#Region "Test Routine"
    ''' <summary>
    ''' The same packet object goes into this network's rxque and into the shared testque.
    ''' </summary>
    Public Sub SendPacketToQueue(ByVal pkt As GenericPacket)
        SyncLock rxque 'Rx queue comes from a different thread
            rxque.Enqueue(pkt)
        End SyncLock

        SyncLock testque 'Rx Test Queue
            testque.Enqueue(pkt)
        End SyncLock
    End Sub
#End Region

#Region "Node Routines"

#End Region

    Public Overridable Function getNode() As GenericNode
        Dim retval As New GenericNode
        retval.parent = Me
        Return retval
    End Function
    Public Overridable Function getPacket() As GenericPacket
        Return New GenericPacket(Me)
    End Function
    ''' <summary>
    ''' Dictionary.Add throws if node_id is already present. ProcessPacket avoids this by checking
    ''' ContainsKey first.
    ''' </summary>
    Public Overridable Sub addnode(ByRef node As GenericNode)
        nodes.Add(node.node_id, node)
        node.parent = Me
        testmsg(" Found " & node.ToString & " ID=" & node.node_id.ToString, Me, node.node_id)

        SyncLock Me
            L3_NodelistChanged = True
        End SyncLock
    End Sub
    ''' <summary>
    ''' Removing an absent ID does nothing. The notification names node.parent, not Me.
    ''' </summary>
    Public Sub delnode(ByRef node As GenericNode)
        nodes.Remove(node.node_id)
        testmsg(" Lost " & node.ToString & " ID=" & node.node_id.ToString, node.parent, node.node_id)

        SyncLock Me
            L3_NodelistChanged = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Example: state n_unknown, a packet arrives with SourceID 5, and 5 is not in nodes. getNode
    ''' builds the node, which is then added. Every node, the new one included, sees the packet, and
    ''' GenericNode.process_packet sets its Lost_retry to 300. A SourceID of -1 means no source, so
    ''' no node is made. In n_config, node handling is skipped, but the packet is still queued for
    ''' L3.
    ''' </summary>
    Public Overridable Sub ProcessPacket(ByVal packet As GenericPacket)
        If state <> network_states.n_config Then
            If (nodes.ContainsKey(packet.SourceID) = False) And (packet.SourceID <> -1) Then
                Dim node As GenericNode = getNode()
                node.node_id = packet.SourceID
                addnode(node)
            End If
            'Every time we see a packet process it and update the node with the new packet!
            For Each pair As KeyValuePair(Of Integer, GenericNode) In nodes
                pair.Value.process_packet(packet)
            Next
        End If

        eL3_packetque.Enqueue(packet)
    End Sub

    ''' <summary>
    ''' Routes the break notice through rxque, so it is processed in order with received packets.
    ''' </summary>
    Public Sub breakmsg(ByVal str As String)
        Dim pkt As GenericPacket = getPacket()

        pkt.cmd = GenericPacket.command.break
        pkt.Text = "Break Received"

        SendPacketToQueue(pkt)
    End Sub
    Public Sub portmsg(ByVal str As String)
        Dim pkt As GenericPacket = getPacket()

        pkt.cmd = GenericPacket.command.portname
        pkt.Text = str

        SendPacketToQueue(pkt)
    End Sub
    ''' <summary>
    ''' Shared, and enqueued straight onto eL3_packetque. It therefore bypasses ProcessPacket and
    ''' the nodes; a source of -1 marks no node.
    ''' </summary>
    Public Shared Sub testmsg(ByVal str As String, ByVal net As GenericNetwork, Optional ByVal source As Integer = -1)
        Dim pkt As GenericPacket = New GenericPacket(net)
        pkt.cmd = GenericPacket.command.notifymsg
        pkt.Text = str
        pkt.SourceID = source

        SyncLock eL3_packetque
            eL3_packetque.Enqueue(pkt)
        End SyncLock
    End Sub

    Public Overridable Sub rxchar(ByVal inbyte As Byte)

    End Sub

    ''' <summary>
    ''' timeout counts 10 ms steps, so Wait(50) blocks for about 500 ms. It pumps checkque on every
    ''' step so received packets keep being processed.
    ''' </summary>
    Public Sub Wait(ByVal timeout As Integer)
        Do While timeout > 0
            timeout -= 1
            Threading.Thread.Sleep(10)
            checkque()
        Loop
    End Sub

    Private Sub ProcTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcTimer.Tick
        checkque()
    End Sub

    ''' <summary>
    ''' Runs m_checkque only on the Parent form's thread. From another thread, Invoke blocks until
    ''' the work finishes. With no Parent, or no window handle yet, nothing is drained.
    ''' </summary>
    Public Sub checkque()
        If Parent IsNot Nothing Then
            If Parent.InvokeRequired = False Then
                If Parent.IsHandleCreated Then
                    m_checkque()
                End If
            Else
                Dim d As New checkdelegate(AddressOf m_checkque)
                Parent.Invoke(d)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A ThreadAbortException from the subclass's DoWork loop is absorbed so the worker ends
    ''' quietly.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            DoWork()
        Catch ex As Threading.ThreadAbortException

        End Try
    End Sub
    Overridable Sub DoWork()

    End Sub

    ''' <summary>
    ''' Each tick calls CheckLost on every node, which counts their retry values down. The node is
    ''' removed after the loop because removing it inside For Each would break the enumeration. If
    ''' several nodes are lost at once, only the last one found is removed per tick.
    ''' </summary>
    Private Sub nodealliveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nodealliveTimer.Tick
        Dim boot As GenericNode = Nothing

        'on a delay, if a node has not contacted the software for x pooling cycles, delete the node
        For Each pair As KeyValuePair(Of Integer, GenericNode) In nodes
            If pair.Value.CheckLost = True Then
                boot = pair.Value
            End If
        Next
        If boot IsNot Nothing Then
            boot.parent.delnode(boot)
        End If
    End Sub

    Public checklok As New Object
#Region "Send Routines"
    ''' <summary>
    ''' Only queues the packet; actual transmission is left to an overriding FlushTX.
    ''' </summary>
    Public Overridable Sub Send(ByVal pkt As GenericPacket)
        SyncLock txque
            txque.Enqueue(pkt)
        End SyncLock
    End Sub

    Public ReadOnly Property tx_count() As Integer
        Get
            SyncLock (txque)
                Return txque.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The base class has no transport, so calling FlushTX without an override throws.
    ''' </summary>
    Public Overridable Sub FlushTX()
        Throw New Exception(" No transmission routine for Network:" & name)
    End Sub

#End Region
End Class
