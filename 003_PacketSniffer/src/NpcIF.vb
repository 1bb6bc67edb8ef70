Friend Class NpcIF

    ' This Section contains all the Public routines and properties available
    ' to other components in the project.
    '*********************************************************************************

    '------ when a NPC gets detected
    Private Const MT_DEVANN As Short = &H1S
    '------ H7DEVAN        (1) Device Announcement   (Ponent ->  Master)

    Private Const DT_DMXIN As Short = &H1S
    Private Const DT_DMXOUT As Short = &H2S
    Private Const DT_LUMA As Short = &H3S
    '------ with luma control commands
    Private Const DT_ISER As Short = &H5S
    Private Const DT_CONS As Short = &H7S
    '------ other communication console
    Private Const DT_VGA As Short = &H8S
    '------ video graphic adapter
    Private Const DT_HAND As Short = &H9S
    Private Const DT_ETHER As Short = &HAS
    Private Const DT_UNIV As Short = &HBS
    '------ universal device
    Private Const DT_NPC As Short = &HDS
    '------ this is a NPC II

    Private Const MT_DEVDAT As Short = &H4S
    '------ H7DEVDAT  (4) Device Data (Master -> Ponent and Ponent -> Master)
    Private Const MT_REPDAT As Short = &H5S
    '------ H7REPDAT  (5) Report Data (Ponent ->  Master)
    Private Const MT_CONF As Short = &H6S
    '------ H7CONF       (6)  Configuration (Master  ->  Ponent and Ponent -> Master)
    Private Const MT_START As Short = 10
    '------ start bulb                 (10)
    Private Const MT_SHUTC As Short = &HBS
    '------ close the shutter          (11)
    Private Const MT_SHUTA As Short = &HCS
    '------ open the shutter           (12)
    Private Const MT_FTP As Short = &HDS
    '------ ftp upload                 (13)

    Private udpPkt(3) As Byte  '4 bytes
    Private rcvIndex As Short
    Private tcpReqMsg(20) As Byte  '21 bytes
    'IP communication packet for the NPC led control
    Private tcpLumaCmd() As Byte
    Private reqPanelReset(15) As Byte  '16 bytes
    Const CONNECT_INTERVAL As Short = 2000

    ' Protected variables visible from outside NpcIF
    Public npcIpAddr As String
    Public npcPort As Integer = 7020
    Public LumaNetPort As Short
    Private Ret As Object
    Private Temp As String
    Private rcvBuffer(10) As String
    Private npcsocket As System.Net.Sockets.TcpClient
    Private WithEvents npcstream As System.Net.Sockets.NetworkStream

    Public ReadOnly Property NetID() As Short
        ' Get the NetID assigned to the Panel implementation 
        Get
            ' The ID is fixed and cannot be configured.
            NetID = 127
            'the net ID is always 127
        End Get
    End Property

    ' This Section contains all the Protected routines and Property implementations
    ' needed to interact with the Panel Interface
    '************************************************************************
    Public Sub OpenPort()
        ' Open driver to given port
        ' set the cfg parameters in the driver
        open_connection()
    End Sub

    Public Sub ClosePort()
        ' Close the Communication Port
        close_connection()
    End Sub

    Public Sub Send(ByRef lumaCmd() As Byte)
        ' Send the supplied string to the panel
        Call setTcpLumaCmd(lumaCmd)

        'The  stream should have been established in the NPCIF
        'by calling setTCPLumaCmd in the subroutine.
    End Sub

    Public Sub ResetStation(ByRef id As Object)
        ' Reset this Interface and attached fixture at given id, if push button
        ' is pressed by the operator
        setReqPanelReset(id)
    End Sub

    Public Sub rebootNPC()
        ' reboot the attached NPC (Network Product Connector) now
        If npcIpAddr.Length = 0 Then
            Exit Sub
        End If

        udpPkt(1) = &H0S
        udpPkt(2) = &H0S
        udpPkt(3) = &HBS
    End Sub

    Public Sub setHoldBreakPacket()
        Dim a As Object = MT_SHUTC
        ' The array size comes from MT_SHUTC (11), giving 13 bytes. Indices up to 12 are filled
        ' below, so the constant cannot shrink below 11.
        Dim b(a + 1) As Byte

        ' The value 11 written big-endian as the length also equals the total minus two, the same
        ' rule the other packets follow.
        b(0) = CByte((a \ CShort(256)) And CShort(255))
        b(1) = CByte((a And CShort(255)))
        b(2) = &H2DS
        b(3) = &H28S
        b(4) = 4
        b(5) = 5
        b(6) = 10
        b(7) = 0
        b(8) = &H3S
        b(9) = CByte(LumaNetPort)
        b(10) = &HAS
        b(11) = &H0S
        b(12) = &H0S

        npcstream.Write(b, 0, b.Length)
    End Sub

    Public Sub setReqPanelReset(ByRef id As Object)
        reqPanelReset(0) = 0           'Length MSB
        ' 14 is the 16-byte buffer minus the two length bytes.
        reqPanelReset(1) = 14          'Length LSB
        reqPanelReset(2) = 0           'msg type MSB
        reqPanelReset(3) = 0           'reportdata msg type LSB
        reqPanelReset(4) = 4           'dest domain
        reqPanelReset(5) = 8           'dest device type MSB
        reqPanelReset(6) = 10          'dest device type LSB
        reqPanelReset(7) = 0           'dest Net-ID MSB
        reqPanelReset(8) = DT_LUMA     'dest Net-ID LSB
        reqPanelReset(9) = LumaNetPort 'report type MSB
        reqPanelReset(10) = 247        'Object type MSB - frame latch
        reqPanelReset(11) = 8          'ObjecttypeHighLSB
        reqPanelReset(12) = DT_LUMA    'ObjecttypeLowLSB
        ' CByte throws OverflowException unless id is in 0 to 255.
        reqPanelReset(13) = CByte(id)  'Object Instance MSB
        reqPanelReset(14) = &H7FS         'max register size
        reqPanelReset(15) = &H7FS         'max register size
    End Sub

    Public Sub setReqMsg()
        tcpReqMsg(0) = 0           'Length MSB
        ' 19 is the 21-byte buffer minus the two length bytes.
        tcpReqMsg(1) = &H13S       'Length LSB
        tcpReqMsg(2) = 0           'msg type MSB
        tcpReqMsg(3) = &H28S       'reportdata msg type LSB
        tcpReqMsg(4) = 4           'dest domain
        tcpReqMsg(5) = 5           'dest device type MSB
        tcpReqMsg(6) = 10          'dest device type LSB
        tcpReqMsg(7) = 0           'dest Net-ID MSB
        tcpReqMsg(8) = DT_LUMA     'dest Net-ID LSB
        tcpReqMsg(9) = LumaNetPort 'report type MSB
        tcpReqMsg(10) = 2          'report type LSB
        tcpReqMsg(11) = 0          'Length MSB
        tcpReqMsg(12) = 1          'Length LSB
        tcpReqMsg(13) = &HFFS      'set report# to 255
        tcpReqMsg(14) = 8          'delay time (msec)
        tcpReqMsg(15) = 0          'delay time (msec) MSB
        tcpReqMsg(16) = 4          'delay time (msec)
        tcpReqMsg(17) = &HFFS      'delay time (msec)
        tcpReqMsg(18) = &HFFS      'delay time (msec)
        tcpReqMsg(19) = &HFFS      'delay time (msec)
        tcpReqMsg(20) = &HFFS      'delay time (msec) LSB
    End Sub


    Public Sub setTcpLumaCmd(ByRef lumaStr() As Byte)
        ' setTcpLumaCmd(byref lumacmd) - builds up the tcp command for the npc
        ' and sends the command

        Dim i As Short


        'Luma command length is variable, so build the tcp comand here
        ReDim tcpLumaCmd(9 + lumaStr.Length)
        tcpLumaCmd(0) = 0                     'Length MSB
        ' The length field counts every byte after itself, so it is the total minus two. A 5-byte
        ' command gives a 15-byte packet with 13 here. Commands over 247 bytes push this past 255
        ' and CByte throws OverflowException.
        tcpLumaCmd(1) = CByte(8 + lumaStr.Length) 'Length LSB

        tcpLumaCmd(2) = 0          'msg type MSB
        tcpLumaCmd(3) = 0          'reportdata msg type LSB

        tcpLumaCmd(4) = 4           'dest domain
        tcpLumaCmd(5) = 8           'dest device type MSB
        tcpLumaCmd(6) = 10          'dest device type LSB
        tcpLumaCmd(7) = 0           'dest Net-ID MSB
        tcpLumaCmd(8) = DT_LUMA     'dest Net-ID LSB
        ' LumaNetPort is narrowed to a byte here and in the other packets, so it must stay in 0 to
        ' 255.
        tcpLumaCmd(9) = LumaNetPort 'contains the report type MSB 
        For i = 10 To (10 + lumaStr.Length) - 1    '10 header bytes that were set
            tcpLumaCmd(i) = lumaStr(i - 10)
        Next i

        ' send them to the device
        Try
            npcstream.Write(tcpLumaCmd, 0, tcpLumaCmd.Length)
        Catch exc As Exception
            ' Write failures are only shown to the operator and are not rethrown, so callers
            ' cannot tell whether the command was sent.
            MsgBox("Unable To write to NPC", MsgBoxStyle.Exclamation, "NPC Error")
        End Try
    End Sub


    'Windows Socket API Support Subroutines 
    Public Sub open_connection()

        setReqMsg()   'set up the request to be sent when needed.
        npcsocket = New System.Net.Sockets.TcpClient()
        ' The request goes out right after connecting, so reports start without waiting for the
        ' first keep-alive.
        npcsocket.Connect(hostname:=npcIpAddr, port:=npcPort)
        npcstream = npcsocket.GetStream()

        npcstream.Write(tcpReqMsg, 0, tcpReqMsg.Length)
    End Sub



    Public Sub close_connection()
        npcstream.Close()
        npcsocket.Close()
    End Sub


    Public Function recieve_thread() As Byte()
        Static d As System.Diagnostics.Stopwatch
        Dim dtBuffer(10) As Byte
        Dim recievedMsgSize As Short

        Dim rtnStr() As Byte

        If d Is Nothing Then
            d = System.Diagnostics.Stopwatch.StartNew()
        End If

        ' The request is resent at most every 2000 ms as a keep-alive. On the first call the new
        ' stopwatch is near zero, so nothing is sent then.
        If d.ElapsedMilliseconds > CONNECT_INTERVAL Then
            d.Restart()

            ' OpenPort must run before this method, or npcsocket is Nothing here.
            If npcsocket.Connected Then
                Try
                    npcstream.Write(tcpReqMsg, 0, tcpReqMsg.Length)
                Catch e As Exception
                    ' couldnt write, but we will just try again next timer
                End Try
            Else
                ' A dropped connection is rebuilt, and the request is sent again as part of that.
                If npcstream IsNot Nothing Then npcstream.Close()
                npcsocket.Close()
                open_connection()
            End If
        End If

        ' check if data ready to receive
        ReDim rtnStr(0)
        If (npcstream IsNot Nothing) Then
            If npcstream.DataAvailable Then

                ' yes
                ' read the report - first of all, lets get the message length
                readExact(dtBuffer, 2)
                ' Only lengths under 256 are accepted. A length above 9 leaves at least 2 payload
                ' bytes after the 8 header bytes.
                If dtBuffer(0) = 0 And dtBuffer(1) > 9 Then

                    ' read the message length
                    recievedMsgSize = dtBuffer(1) - 8
                    ' get the rest of the header
                    readExact(dtBuffer, 8)

                    If (recievedMsgSize > 0) Then
                        ReDim rtnStr((recievedMsgSize - 1))
                        readExact(rtnStr, recievedMsgSize)
                        ' dtBuffer(2) holds packet byte 4. The payload is kept only when it equals
                        ' 4.
                        If dtBuffer(2) <> &H4S Then
                            ' then free the return string
                            ReDim rtnStr(0)
                            npcstream.Flush()
                        End If
                    Else
                        npcstream.Flush()
                    End If
                Else
                    ' this is something else so far
                    Dim skip(CInt(dtBuffer(0)) * 256 + dtBuffer(1) - 1) As Byte
                    readExact(skip, skip.Length)
                End If
            Else
                'gives time to update the ui
                System.Threading.Thread.Sleep(1)
            End If

        End If

        ' A one-byte array means no report was taken, because a kept payload always has at least 2
        ' bytes.
        Return rtnStr
    End Function

    Private Sub readExact(ByVal buf() As Byte, ByVal count As Integer)
        Dim got As Integer = 0
        Dim n As Integer
        Do While got < count
            n = npcstream.Read(buf, got, count - got)
            If n = 0 Then Exit Do
            got += n
        Loop
    End Sub

End Class
