''' <summary>
''' Opens the network named on the command line and prints each packet as PacketSniffer decodes it,
''' until Enter is pressed or standard input ends. A last argument CMD shows only that command.
'''   can [CMD]               LumaCanNetwork on the CAN adapter; sends a node-ID query
'''   udp HOST PORT [CMD]     LumaCanNetwork over UDP, sending to HOST:PORT; sends a node-ID query
'''   serial PORT [CMD]       LumaNetwork on a serial port
'''   bridge HOST PORT [CMD]  LumaNetwork through the bridge at HOST:PORT
'''   sector PORT [CMD]       SectorNetwork on a serial port
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        Dim container As New ComponentModel.Container
        Dim net As GenericNetwork
        Dim used As Integer = 2
        Select Case If(args.Length > 0, args(0), "")
            Case "can", "udp"
                Dim lc As New LumaCanNetwork(container, "LumaCan")
                If args(0) = "can" Then
                    lc.usingkvasser = True
                    used = 1
                Else
                    lc.usingnetwork = True
                    lc.EthernetPeer = New IPEndPoint(IPAddress.Parse(args(1)), CInt(args(2)))
                    used = 3
                End If
                lc.InitializeNetwork()
                ' The reader opens the adapter; the query waits until it has.
                Threading.Thread.Sleep(500)
                lc.QueryNetwork()
                net = lc
            Case "serial", "bridge"
                Dim ln As New LumaNetwork(container, "Lumanet")
                If args(0) = "serial" Then
                    ln.SerialPort1.PortName = args(1)
                Else
                    ln.ifmode = LumaNetwork.i_ifmode.i_npc_a
                    ln.npcAddr = args(1)
                    ln.npcPort = CInt(args(2))
                    used = 3
                End If
                ln.InitializeNetwork()
                net = ln
            Case "sector"
                Dim sn As New SectorNetwork(container, "Sectornet")
                sn.SerialPort1.PortName = args(1)
                sn.InitializeNetwork()
                net = sn
            Case Else
                Console.Error.WriteLine("usage: PacketSnifferExample.exe can|udp HOST PORT|serial PORT|bridge HOST PORT|sector PORT [CMD]")
                Return 2
        End Select

        Dim filter As New GenericFilter
        filter.run = True
        If args.Length > used Then
            filter.inclusive = True
            filter.filters.Add(New GenericFilter.filteritem With {.network = net, .cmd = CInt(args(used)), .address = -1})
        End If
        AddHandler filter.eL3_rxpacket, Sub(p As GenericPacket) Console.WriteLine(p.ToString())

        ' The network hands its packets on only while its Parent form has a handle.
        Dim form As New Windows.Forms.Form
        Dim handle As IntPtr = form.Handle
        net.Parent = form
        Dim reader As Threading.Thread = New Threading.Thread(Sub() Console.ReadLine())
        reader.Start()
        Do While reader.IsAlive
            net.Wait(1)
            GenericNetwork.Process_L3()
        Loop
        Environment.Exit(0)
    End Function
End Module
