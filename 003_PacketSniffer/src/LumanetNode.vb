' Tracks one panel node on the network and talks to it through the parent network's sendcmd.
' process_packet handles only packets from this node: it updates identity, LCD text, LED bytes and
' property replies, stores EEPROM blocks as they arrive, and answers the node's block requests
' during uploads. Blocking requests such as getDatabase and Query_EEPROM send a command and then
' poll parent.Wait until process_packet sets a shared field (respcount or lastEErx). Flash and
' EEPROM images are kept in two DataTables with Address and Data columns. They can be filled from
' a raw binary file, XML or a device read, and are then sent block by block while UploadFlash or
' Uploadactive is set.
Imports canlibCLSNET

Public Class LumanetNode
    Inherits GenericNode
    ''' <summary>
    ''' CType throws InvalidCastException if the base parent is not a LumaNetwork, so this node only
    ''' works under that network type.
    ''' </summary>
    Public Shadows ReadOnly Property parent() As LumaNetwork
        Get
            Return CType(MyBase.parent, LumaNetwork)
        End Get
    End Property
    ''' <summary>
    ''' process_packet replaces this with the packet data of a UINT_16 property reply. The
    ''' getDatabase readers parse it from index 3 on.
    ''' </summary>
    Public respdata(255) As Byte
    ''' <summary>
    ''' Zero means no reply yet. getDatabase clears it before sending, and process_packet sets it to
    ''' datacount - 3 when a matching reply arrives.
    ''' </summary>
    Public respcount As Byte
    ''' <summary>
    ''' Holds the packet data of replies whose property type is 6, with resptypcount set the same
    ''' way as respcount.
    ''' </summary>
    Public resptypdata(255) As Byte
    Public resptypcount As Byte
    Public Master As Integer
    Public tokeninit As Boolean = False
    Public lasttokentime As Date
    Public lastts As Date
    ''' <summary>
    ''' Time between the last two tokens. longtokentriptime and shorttokentriptime hold the largest
    ''' and smallest of these since the last reset.
    ''' </summary>
    Public tokentriptime As TimeSpan
    Public longtokentriptime As TimeSpan
    Public shorttokentriptime As TimeSpan
    Public Tokenpasstime As TimeSpan
    Public resetstatistics As Boolean
    ''' <summary>
    ''' One row per 64-byte chunk of the flash file. Address is the row index, not a byte address.
    ''' </summary>
    Public flashmem As New DataTable
    ''' <summary>
    ''' Rows of 16 bytes each. Address holds the byte address, so getbyte can find address A in row
    ''' A &gt;&gt; 4.
    ''' </summary>
    Public eeprom As New DataTable

    Public LCD1 As String
    Public LCD2 As String
    Public LED() As Byte

    Public UploadFlash As Boolean
    ''' <summary>
    ''' Set back to 0 on each flash block request the node makes.
    ''' </summary>
    Public FlashTimeout As UInt16
    Public Uploadactive As Boolean
    Public currentblock As Integer
    Public Shared currentuploadnode As Byte
    Private Const FLASHPACKETSIZE As Byte = 64

    ''' <summary>
    ''' Finds the 16-byte row by address &gt;&gt; 4 and the byte by the low nibble. For example,
    ''' address &amp;H123 reads row &amp;H12 (18), byte 3. A row index past the table's end throws.
    ''' </summary>
    Public Shared Function getbyte(ByVal address As UInt32, ByVal table As DataTable) As Byte
        Dim data() As Byte
        data = table.Rows(address >> 4)("Data")
        Return data(address And &HF)
    End Function

    ''' <summary>
    ''' Uses the same row and nibble mapping as getbyte, then writes the array back into the row. No
    ''' Return is given, so the function result is always 0.
    ''' </summary>
    Public Shared Function setbyte(ByVal address As UInt32, ByVal table As DataTable, ByVal data As Byte) As Byte
        Dim data_() As Byte
        data_ = table.Rows(address >> 4)("Data")
        data_(address And &HF) = data
        table.Rows(address >> 4)("Data") = data_
    End Function

    ''' <summary>
    ''' Counts the set bits of data. &amp;HA5 (10100101) gives 4 and &amp;HFF gives 8. The ninth
    ''' pass always sees 0, because a Byte has only 8 bits.
    ''' </summary>
    Private Function chksum(ByVal data As Byte) As Byte
        Dim result As Byte
        result = 0
        For i = 0 To 8
            If data And &H1 Then
                result = result + 1
            End If
            data = data >> 1
        Next
        Return result
    End Function

    ''' <summary>
    ''' Drops packets from any other node, and any packet whose exact runtime type is not
    ''' LumanetPacket, so subclasses are dropped too. It then acts on the command code. Several
    ''' fields it sets are the signals that the blocking request methods wait for.
    ''' </summary>
    Public Overrides Sub process_packet(ByRef genPacket As GenericPacket)
        Dim tablepos As UInt32
        Dim checksum As Integer
        Dim eepromwords(15) As Byte
        Dim eepromwords2(15) As Byte
        Dim i As Integer
        Dim xferdone() As Byte
        Dim flashpacket() As Byte
        Dim eepromdone() As Byte
        Dim eeprompacket() As Byte

        If genPacket.SourceID <> Me.node_id Then
            Return
        End If

        If Not genPacket.GetType Is GetType(LumanetPacket) Then
            Return
        End If

        With CType(genPacket, LumanetPacket)

            Select Case .cmd
                Case LumanetPacket.t_cmd.CMD_RESP_PANEL_ID
                    ' Identity is taken only from replies to a request for this node's own id.
                    If .PannelrequestID = node_id Then
                        node_type = .dataunion.devtype
                        node_type_text = .nodetypetxt
                        Master = .dataunion.masterID
                        revision = .revision
                    End If

                Case LumanetPacket.t_cmd.CMD_REQ_MEM_XFER
                    Select Case .Memory_Mode
                        ' Only mode 5 is handled. In that mode the node asks for the next upload
                        ' block. If both UploadFlash and Uploadactive are set, one request gets a
                        ' flash reply and an EEPROM reply.
                        Case 2
                        Case 3
                        Case 4
                        Case 5
                            If UploadFlash Then
                                FlashTimeout = 0
                                ' With an empty table, Count - 1 is -1, so the test below sends
                                ' the done packet straight away.
                                If flashmem.Rows.Count = 0 Then
                                    UploadFlash = False
                                End If
                                currentblock = .Memory_Block
                                ' loadflash always appends a final empty row, so Count - 1 is the
                                ' index of that row and blocks 0 to Count - 2 carry data. A
                                ' 130-byte file gives rows of 64, 64, 2 and 0 bytes: blocks 0 to 2
                                ' are sent, and any block of 3 or more gets the done packet.
                                If .Memory_Block >= flashmem.Rows.Count - 1 Then
                                    xferdone = New Byte() {3, &HEE, 8, 0}
                                    parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, xferdone)
                                Else
                                    ' Byte 0 (65) equals the number of bytes after it: 64 data
                                    ' bytes plus the checksum in byte 65. The &HFF fill stays only
                                    ' where the last block is shorter than 64 bytes.
                                    flashpacket = New Byte() {65, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        0}
                                    tablepos = .Memory_Block
                                    checksum = 0
                                    For i = 0 To 63
                                        ' A shorter last row keeps the &HFF fill for its missing bytes.
                                        If i < flashmem.Rows(tablepos)("Data").Length Then
                                            flashpacket(i + 1) = flashmem.Rows(tablepos)("Data")(i)
                                        End If
                                        ' The &HFF fill counts too, 8 per byte. A full packet of
                                        ' 64 &HFF bytes sums to 512, and 512 And 255 gives a
                                        ' checksum of 0.
                                        checksum = checksum + chksum(flashpacket(i + 1))
                                    Next
                                    flashpacket(65) = 255 And checksum
                                    parent.sendcmd(LumanetPacket.t_cmd.CMD_MEMORY_PACKET, GenericPacket.check_type.c_NONE, flashpacket)
                                    ' Once block 0 has been served, no further flash requests are
                                    ' answered until Request_memory_upload sets the flag again.
                                    If tablepos = 0 Then
                                        UploadFlash = False
                                    End If
                                End If
                            End If

                            If Uploadactive Then
                                ' 1024 blocks of 32 bytes cover 32768 bytes, so the eeprom table
                                ' must hold 2048 rows of 16 bytes before the upload starts.
                                If .Memory_Block >= 1024 Then
                                    eepromdone = New Byte() {3, 0, 8, 0}
                                    eepromdone(1) = node_id
                                    parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, eepromdone)
                                    Uploadactive = False
                                Else
                                    ' The closing 86 is only a placeholder. It is overwritten with
                                    ' the checksum below.
                                    eeprompacket = New Byte() {33, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, _
                                        86}
                                    ' Each block spans two 16-byte rows. Block 5 reads addresses
                                    ' 160 to 191, which are rows 10 and 11.
                                    tablepos = .Memory_Block * 32
                                    checksum = 0
                                    For i = 0 To 31
                                        checksum = checksum + chksum(getbyte(tablepos + i, eeprom))
                                        eeprompacket(i + 1) = getbyte(tablepos + i, eeprom)
                                    Next
                                    eeprompacket(33) = 255 And checksum
                                    parent.sendcmd(LumanetPacket.t_cmd.CMD_MEMORY_PACKET, GenericPacket.check_type.c_NONE, eeprompacket)
                                End If
                            End If
                        Case 7
                        Case 8
                    End Select

                Case LumanetPacket.t_cmd.CMD_MEMORY_PACKET
                    If .Memory_targetID = node_id Then
                        Select Case .Memory_Mode
                            Case 2
                            Case 3
                            Case 4 'EEPROM memory read
                                ' Length - 4 is taken as the payload size per block, so the block
                                ' number times it gives the first byte address of this block.
                                tablepos = .Memory_Block * (.Length - 4)
                                If .Length > 20 Then

                                    Array.Copy(.packetdata, 0, eepromwords, 0, 16)
                                    ' With no primary key, LoadDataRow appends rows in arrival
                                    ' order. getbyte only finds the right bytes when blocks arrive
                                    ' in order, as Query_EEPROM requests them. The Address column
                                    ' here holds the byte address. Only the next block in order is
                                    ' stored, so a repeated reply adds no rows.
                                    If eeprom.Rows.Count = .Memory_Block * 2 Then
                                        eeprom.LoadDataRow(New Object() {tablepos, eepromwords}, True)
                                        tablepos = tablepos + 16

                                        Array.Copy(.packetdata, 16, eepromwords2, 0, 16)
                                        eeprom.LoadDataRow(New Object() {tablepos, eepromwords2}, True)
                                    End If

                                    ' This is set even for a repeated block that was not stored,
                                    ' so a waiting Query_EEPROM still moves on.
                                    lastEErx = .Memory_Block

                                End If
                            Case 5
                            Case 7
                            Case 8
                        End Select
                    End If

                Case LumanetPacket.t_cmd.CMD_LED_UPDATE
                    If LED Is Nothing Then
                        ReDim LED(1)
                    End If
                    If .datacount <> LED.Length Then
                        ' ReDim clears the array and makes datacount + 1 elements. The copy below
                        ' fills indexes 0 to datacount - 1 from packetdata(1) to
                        ' packetdata(datacount).
                        ReDim LED(.datacount)
                    End If
                    For i = 1 To LED.Length - 1
                        LED(i - 1) = .packetdata(i)
                    Next

                Case LumanetPacket.t_cmd.CMD_DIGITAL_INSTRUMENTS
                    ' Any LCDline value other than &H80 or &HC0 is ignored.
                    If .dataunion.LCDline = &H80 Then
                        LCD1 = .LCDtext
                    End If

                    If .dataunion.LCDline = &HC0 Then
                        LCD2 = .LCDtext
                    End If
                Case LumanetPacket.t_cmd.CMD_EXTENDED_REMOTE_PROPERTY
                    If .dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Source <> node_id Then
                        Exit Select
                    End If
                    If .dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Type = LumanetNode.Remote_Datatype.PROPERTY_TYPE_UINT_16 Then
                        ' The array reference is replaced, not copied into. A nonzero respcount is
                        ' what ends the wait in getDatabase.
                        respdata = .packetdata
                        respcount = .datacount - 3
                    End If
                    If .dataunion.CMD_EXTENDED_REMOTE_PROPERTY.Type = 6 Then
                        resptypdata = .packetdata
                        resptypcount = .datacount - 3
                    End If

            End Select

        End With
    End Sub

    ''' <summary>
    ''' Sends {1, node_id, &amp;HFF, cmd2...} and waits for the reply, leaving it in respdata and
    ''' respcount for the caller. A reply counts only if bytes 3 onward echo cmd2. A mismatch clears
    ''' respcount and waits again. All waits draw on the same budget of 200 Wait(1) calls, and when
    ''' it runs out the method returns with respcount still 0.
    ''' </summary>
    Public Sub getDatabase(ByVal ParamArray cmd2() As Byte)
        Dim timeoutcount As Int16 = 200
        Dim sendcmd(cmd2.Length + 2) As Byte

        sendcmd(0) = &H1
        sendcmd(1) = Me.node_id
        sendcmd(2) = &HFF

        For i = 0 To cmd2.Length - 1
            sendcmd(3 + i) = cmd2(i)
        Next

        ' process_packet sets respdata and respcount without taking this lock, so the lock only
        ' keeps two callers on this object from interleaving their requests.
        SyncLock respdata
            respcount = 0
            parent.sendcmd(LumanetPacket.t_cmd.CMD_EXTENDED_REMOTE_DATABASE, GenericPacket.check_type.c_NONE, sendcmd)

            Dim p As Integer
            Dim data As Byte
            Do
                While respcount = 0 And timeoutcount <> 0
                    parent.Wait(1)
                    timeoutcount = timeoutcount - 1
                End While

                p = 3
                If timeoutcount <> 0 Then
                    For Each data In cmd2
                        If respdata(p) <> data Then
                            parent.Wait(1)
                            respcount = 0
                            Continue Do
                        End If
                        p = p + 1
                    Next
                End If
                Exit Do
            Loop
        End SyncLock

    End Sub

    ''' <summary>
    ''' Finds the first byte at or above &amp;H80 from index 3 and reads the bytes after it, up to
    ''' respcount, as a big-endian number. With a marker at index 5 and respcount 7, the value is
    ''' respdata(6) * 256 + respdata(7). It returns 0 when there is no reply or no marker.
    ''' </summary>
    Public Overrides Function getDatabasenumber(ByVal ParamArray cmd2() As Byte) As UInt32
        Dim i As Integer
        Dim p As Integer
        Dim value As UInt32

        getDatabase(cmd2)

        If respcount = 0 Then
            Return Nothing
        End If

        ' More than four bytes after the marker overflow UInt32. The exception is swallowed: the
        ' partial value is returned and respcount is not cleared.
        Try
            For i = 3 To respcount
                If (respdata(i) >= &H80) Then
                    'found number
                    value = 0

                    For p = i + 1 To respcount
                        value = value * 256 + respdata(p)
                    Next
                    Exit For
                End If
            Next
            respcount = 0
        Catch ex As Exception

        End Try

        Return value
    End Function

    ''' <summary>
    ''' Uses the same marker scan as getDatabasenumber but returns the bytes as two uppercase hex
    ''' digits each. &amp;H01, &amp;HA2 gives "01A2". No reply or no marker gives "".
    ''' </summary>
    Public Function getDatabasenumber_str(ByVal ParamArray cmd2() As Byte) As String
        Dim i As Integer
        Dim p As Integer
        Dim value As String

        getDatabase(cmd2)
        value = ""

        If respcount = 0 Then
            Return value
        End If

        Try
            For i = 3 To respcount
                If (respdata(i) >= &H80) Then
                    'found number
                    value = ""

                    For p = i + 1 To respcount
                        value += String.Format("{0:X2}", respdata(p))
                    Next
                    Exit For
                End If
            Next
            respcount = 0
        Catch ex As Exception

        End Try

        Return value

    End Function


    ''' <summary>
    ''' Uses the same marker scan but turns each byte after the marker into a character with Chr.
    ''' Nothing catches exceptions here.
    ''' </summary>
    Public Overrides Function getDatabasetext(ByVal ParamArray cmd2() As Byte) As String
        Dim i As Integer
        Dim p As Integer
        Dim value As String
        getDatabase(cmd2)
        value = ""

        If respcount = 0 Then
            Return ""
        End If

        For i = 3 To respcount
            If (respdata(i) >= &H80) Then
                'found number
                value = ""

                For p = i + 1 To respcount
                    value += Chr(respdata(p))
                Next
                Exit For
            End If
        Next
        respcount = 0
        Return value
    End Function

    ''' <summary>
    ''' Sends {3, node_id, &amp;HFF, cmd2..., text} without waiting for a reply. The text is cut or
    ''' padded with spaces to exactly length bytes: length 4 and "AB" send "AB  ".
    ''' </summary>
    Public Overrides Sub setDatabasetext(ByVal length As Byte, ByVal text As String, ByVal ParamArray cmd2() As Byte)
        Dim sendcmd(cmd2.Length + 2 + length) As Byte

        sendcmd(0) = &H3
        sendcmd(1) = Me.node_id
        sendcmd(2) = &HFF

        For i = 0 To cmd2.Length - 1
            sendcmd(3 + i) = cmd2(i)
        Next

        For i = 1 To length
            If (text.Length >= i) Then
                sendcmd(i + 2 + cmd2.Length) = Asc(text(i - 1))
            Else
                sendcmd(i + 2 + cmd2.Length) = Asc(" ")
            End If
        Next
        parent.sendcmd(LumanetPacket.t_cmd.CMD_EXTENDED_REMOTE_DATABASE, GenericPacket.check_type.c_NONE, sendcmd)

    End Sub

    ''' <summary>
    ''' Writes the low byte last, so the number goes out big-endian. With length 2, &amp;H1234 ends
    ''' in &amp;H12, &amp;H34. GetBytes of a UInt16 gives two bytes, so a length above 2 throws, and
    ''' length 1 sends only the low byte.
    ''' </summary>
    Public Overrides Sub setDatabasenumber(ByVal length As Byte, ByVal number As UInt16, ByVal ParamArray cmd2() As Byte)
        Dim sendcmd(cmd2.Length + 2 + length) As Byte

        sendcmd(0) = &H3
        sendcmd(1) = Me.node_id
        sendcmd(2) = &HFF

        For i = 0 To cmd2.Length - 1
            sendcmd(3 + i) = cmd2(i)
        Next

        For i = 1 To length
            sendcmd(length - i + 3 + cmd2.Length) = System.BitConverter.GetBytes(number)(i - 1)
        Next
        parent.sendcmd(LumanetPacket.t_cmd.CMD_EXTENDED_REMOTE_DATABASE, GenericPacket.check_type.c_NONE, sendcmd)

    End Sub

    ''' <summary>
    ''' The first token only records its time. Later tokens measure the gap from the previous one. A
    ''' packet time that is not newer keeps the previous trip time.
    ''' </summary>
    Public Sub process_token(ByRef Packet As LumanetPacket)
        If tokeninit Then

            If Packet.pkttime > lastts Then
                tokentriptime = Packet.pkttime - lastts
            End If

            ' A longest trip over one minute restarts the statistics, and so does the initial
            ' resetstatistics = True set in New. Both extremes are then seeded from the current
            ' trip.
            If longtokentriptime > New TimeSpan(0, 1, 0) Then
                resetstatistics = True
            End If

            If resetstatistics Then
                longtokentriptime = tokentriptime
                shorttokentriptime = tokentriptime
                resetstatistics = False
            Else
                If tokentriptime > longtokentriptime Then
                    longtokentriptime = tokentriptime
                End If
                If tokentriptime < shorttokentriptime Then
                    shorttokentriptime = tokentriptime
                End If
            End If
        Else
            tokeninit = True
        End If
        lastts = Packet.pkttime
        lasttokentime = Packet.pkttime
    End Sub

    Sub Query_ID()
        Dim cmd(0) As Byte
        Dim pkt() As Byte
        cmd(0) = 0

        ' pkt refers to the same array as cmd, so the one-byte payload is just this node's id.
        pkt = cmd
        pkt(0) = node_id

        parent.sendcmd(LumanetPacket.t_cmd.CMD_REQUEST_PANEL_ID, GenericPacket.check_type.c_NONE, pkt)

    End Sub

    ''' <summary>
    ''' The table name must match the one writefile uses, or ReadXml finds no rows for this table.
    ''' </summary>
    Public Shared Sub loadmem(ByVal filename As String, ByVal table As DataTable)
        table.Clear()
        table.TableName = "Memory Table"
        table.ReadXml(filename)
    End Sub

    ''' <summary>
    ''' Clears the eeprom table and reads it back one block at a time, with blocks in order so rows
    ''' are appended in address order. pkt(3) and pkt(4) carry the block number's high and low
    ''' bytes: block 300 sends 1, 44.
    ''' </summary>
    Sub Query_EEPROM()
        Dim pkt(4) As Byte
        Dim a As Integer
        Dim retryblock As Integer = -1
        pkt(0) = &H4
        pkt(1) = &H0
        pkt(2) = &H4
        pkt(3) = &H0
        pkt(4) = &H0
        eeprom.Clear()
        pkt(1) = Me.node_id
        Query_ID()
        ' Gives the identity request time to be answered before the block requests start.
        Threading.Thread.Sleep(500)
        ' 1024 blocks of 32 bytes. On timeout (100 Wait(1) calls) a is stepped back and Next
        ' returns it to the same block, which is requested once more. A second timeout on that
        ' block ends the query.
        For a = 0 To 1023

            pkt(3) = (a \ 256) Mod 256
            pkt(4) = a Mod 256
            ' -1 matches no block, so only a reply stored for block a ends the wait below.
            lastEErx = -1
            parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, pkt)
            Dim timeout As Int32
            timeout = 100
            While (lastEErx <> a)
                parent.Wait(1)
                timeout = timeout - 1
                If timeout = 0 Then
                    If retryblock = a Then
                        Return
                    End If
                    retryblock = a
                    a = a - 1
                    lastEErx = a
                End If
            End While
        Next
    End Sub

    ''' <summary>
    ''' Sets Uploadactive before sending the request, so the node's mode-5 block requests are
    ''' answered from the eeprom table until block 1024.
    ''' </summary>
    Sub Upload_EEPROM()
        Dim pkt(3) As Byte
        pkt(0) = &H3
        pkt(1) = &H0
        pkt(2) = 2
        pkt(3) = &HEE

        pkt(1) = Me.node_id
        Query_ID()
        Uploadactive = True
        parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, pkt)
    End Sub

    Shared Sub writefile(ByVal file As String, ByVal data As DataTable)
        data.TableName = "Memory Table"
        ' DataTable.WriteXml needs a table name, which is set above. Using closes the file even
        ' when writing fails.
        Using stream As New IO.StreamWriter(file)
            data.WriteXml(stream)
        End Using
    End Sub

    ''' <summary>
    ''' Sends the request and sets UploadFlash, so that process_packet serves the node's requests
    ''' from flashmem. loadflash should fill flashmem first.
    ''' </summary>
    Sub Request_memory_upload()
        Dim pkt(3) As Byte
        pkt(0) = &H3
        pkt(1) = &H0
        pkt(2) = 7
        pkt(3) = &HEE

        pkt(1) = Me.node_id
        parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, pkt)

        UploadFlash = True
    End Sub

    Sub node_reset()
        Dim pkt(3) As Byte
        pkt(0) = &H3
        pkt(1) = &H0
        pkt(2) = &HF7
        pkt(3) = &H7F
        pkt(1) = Me.node_id
        parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, pkt)

    End Sub

    ''' <summary>
    ''' Sends the same packet that process_packet sends when an EEPROM upload ends, here for this
    ''' node.
    ''' </summary>
    Sub Memory_xfer_complete()
        Dim pkt(3) As Byte
        pkt(0) = &H3
        pkt(1) = &H0
        pkt(2) = &H8
        pkt(3) = &H0
        pkt(1) = Me.node_id
        parent.sendcmd(LumanetPacket.t_cmd.CMD_REQ_MEM_XFER, GenericPacket.check_type.c_NONE, pkt)
    End Sub


    Sub upgrade(ByVal bw As System.ComponentModel.BackgroundWorker)

    End Sub


    Private Sub upgrade_async()

    End Sub

    ''' <summary>
    ''' The column order, Address then Data, matches the object arrays passed to LoadDataRow
    ''' elsewhere.
    ''' </summary>
    Sub New()
        node_type_text = "Unknown"
        resetstatistics = True
        flashmem.Columns.Add("Address", System.Type.GetType("System.UInt32"))
        flashmem.Columns.Add("Data", System.Type.GetType("System.Byte[]"))

        eeprom.Columns.Add("Address", System.Type.GetType("System.UInt32"))
        eeprom.Columns.Add("Data", System.Type.GetType("System.Byte[]"))

        Uploadactive = False
    End Sub

    ''' <summary>
    ''' The loop test runs after each read, so the zero-length array read at end of file is still
    ''' appended as a last, empty row. The flash upload relies on that row to detect the end of the
    ''' data.
    ''' </summary>
    Public Sub loadflash(ByVal file As String)

        Using s As New IO.StreamReader(file)
            Dim reader As New IO.BinaryReader(s.BaseStream)
            Dim dat(64) As Byte
            Dim a As UInt32
            a = 0


            flashmem.Clear()
            While dat.Length <> 0
                dat = reader.ReadBytes(64)
                flashmem.LoadDataRow(New Object() {a, dat}, True)
                a = a + 1

            End While
        End Using
    End Sub
    ''' <summary>
    ''' Shared between process_packet, which sets it to each received block number, and
    ''' Query_EEPROM, which waits for it to reach the requested block.
    ''' </summary>
    Private lastEErx As Short
    ''' <summary>
    ''' Values are single bits that can be combined, except NORMAL_REPEAT (3), which is NORMAL or
    ''' AUTOREPEAT.
    ''' </summary>
    Enum Key_flags
        KEYFLAGS_NONE = 0
        KEYFLAGS_NORMAL = 1
        KEYFLAGS_AUTOREPEAT = 2
        KEYFLAGS_NORMAL_REPEAT = 3
        KEYFLAGS_NETWORK = 4
        KEYFLAGS_SCHEDULER = 8
        KEYFLAGS_SEQUENCER = 16
        KEYFLAGS_OCCSENSOR = 32
        KEYFLAGS_PRESET = 128

    End Enum

    ''' <summary>
    ''' process_packet compares against PROPERTY_TYPE_UINT_16 and also the bare value 6, which has
    ''' no member here.
    ''' </summary>
    Enum Remote_Datatype
        PROPERTY_TYPE_BOOL = 0
        PROPERTY_TYPE_UINT_8 = 1
        PROPERTY_TYPE_UINT_16 = 2
        PROPERTY_TYPE_UINT_24 = 3
        PROPERTY_TYPE_UINT_32 = 4
        PROPERTY_TYPE_STRING = 5
        PROPERTY_TYPE_ARRAY = 64
        PROPERTY_TYPE_BRANCH = 65
        PROPERTY_TYPE_BITARRAY = 66
        PROPERTY_TYPE_HOLDER = 67

    End Enum

    ''' <summary>
    ''' Channel codes follow 8 * (n - 1) plus 0 for down, 1 for up and 2 for info. Presets follow 8
    ''' * (n - 1) + 5. Every code is below &amp;H80, so pushbutton can set the top bit for a
    ''' release.
    ''' </summary>
    Enum key_press
        KEYDRIVER_BUTTON_ARROW_LEFT = 3
        KEYDRIVER_BUTTON_ARROW_UP = 11
        KEYDRIVER_BUTTON_ARROW_DOWN = 19
        KEYDRIVER_BUTTON_ARROW_RIGHT = 27
        KEYDRIVER_BUTTON_CLEAR = 35
        KEYDRIVER_BUTTON_SELECT_SAVE = 43
        KEYDRIVER_BUTTON_MENU = 51
        KEYDRIVER_BUTTON_CANCEL = 52
        KEYDRIVER_BUTTON_LOCK = 36
        KEYDRIVER_BUTTON_PAGE_ZONES = 59
        KEYDRIVER_BUTTON_MASTER_UP = 20
        KEYDRIVER_BUTTON_MASTER_DOWN = 28
        KEYDRIVER_BUTTON_MASTERUP_AUTOREPEAT = 68
        KEYDRIVER_BUTTON_MASTERUP_AUTOREPEAT_FROM_MASTER = 100
        KEYDRIVER_BUTTON_MASTERDOWN_AUTOREPEAT = 76
        KEYDRIVER_BUTTON_MASTERDOWN_AUTOREPEAT_FROM_MASTER = 108
        KEYDRIVER_BUTTON_MASTERUP_KEYUP = 84
        KEYDRIVER_BUTTON_MASTERDOWN_KEYUP = 92
        KEYDRIVER_BUTTON_MAX_OFF = 12
        KEYDRIVER_BUTTON_MAX_ON = 4
        KEYDRIVER_BUTTON_PRESET_1 = 5
        KEYDRIVER_BUTTON_PRESET_2 = 13
        KEYDRIVER_BUTTON_PRESET_3 = 21
        KEYDRIVER_BUTTON_PRESET_4 = 29
        KEYDRIVER_BUTTON_PRESET_5 = 37
        KEYDRIVER_BUTTON_PRESET_6 = 45
        KEYDRIVER_BUTTON_PRESET_7 = 53
        KEYDRIVER_BUTTON_PRESET_8 = 61
        KEYDRIVER_BUTTON_PRESET_9 = 69
        KEYDRIVER_BUTTON_PRESET_10 = 77
        KEYDRIVER_BUTTON_PRESET_11 = 85
        KEYDRIVER_BUTTON_PRESET_12 = 93
        KEYDRIVER_BUTTON_PRESET_13 = 101
        KEYDRIVER_BUTTON_PRESET_14 = 109
        KEYDRIVER_BUTTON_PRESET_15 = 117
        KEYDRIVER_BUTTON_PRESET_16 = 125

        KEYDRIVER_BUTTON_CHANNEL_DOWN_1 = 0
        KEYDRIVER_BUTTON_CHANNEL_DOWN_2 = 8
        KEYDRIVER_BUTTON_CHANNEL_DOWN_3 = 16
        KEYDRIVER_BUTTON_CHANNEL_DOWN_4 = 24
        KEYDRIVER_BUTTON_CHANNEL_DOWN_5 = 32
        KEYDRIVER_BUTTON_CHANNEL_DOWN_6 = 40
        KEYDRIVER_BUTTON_CHANNEL_DOWN_7 = 48
        KEYDRIVER_BUTTON_CHANNEL_DOWN_8 = 56

        KEYDRIVER_BUTTON_CHANNEL_UP_1 = 1
        KEYDRIVER_BUTTON_CHANNEL_UP_2 = 9
        KEYDRIVER_BUTTON_CHANNEL_UP_3 = 17
        KEYDRIVER_BUTTON_CHANNEL_UP_4 = 25
        KEYDRIVER_BUTTON_CHANNEL_UP_5 = 33
        KEYDRIVER_BUTTON_CHANNEL_UP_6 = 41
        KEYDRIVER_BUTTON_CHANNEL_UP_7 = 49
        KEYDRIVER_BUTTON_CHANNEL_UP_8 = 57

        KEYDRIVER_BUTTON_CHANNEL_INFO_1 = 2
        KEYDRIVER_BUTTON_CHANNEL_INFO_2 = 10
        KEYDRIVER_BUTTON_CHANNEL_INFO_3 = 18
        KEYDRIVER_BUTTON_CHANNEL_INFO_4 = 26
        KEYDRIVER_BUTTON_CHANNEL_INFO_5 = 34
        KEYDRIVER_BUTTON_CHANNEL_INFO_6 = 42
        KEYDRIVER_BUTTON_CHANNEL_INFO_7 = 50
        KEYDRIVER_BUTTON_CHANNEL_INFO_8 = 58

    End Enum

    Public Delegate Sub del()

    ''' <summary>
    ''' Sends {5, node_id, code, flags, hold}. A release adds &amp;H80 to the code, so PRESET_1 (5)
    ''' is sent as 133 on release.
    ''' </summary>
    Public Sub pushbutton(ByVal switch As key_press, ByVal press As Boolean, ByVal flags As Key_flags, ByVal hold As Byte)
        If press Then
            parent.sendcmd(LumanetPacket.t_cmd.CMD_BUTTON_PRESS, GenericPacket.check_type.c_NONE, New Byte() {&H5, node_id, switch, flags, hold})
        Else
            parent.sendcmd(LumanetPacket.t_cmd.CMD_BUTTON_PRESS, GenericPacket.check_type.c_NONE, New Byte() {&H5, node_id, switch + &H80, flags, hold})
        End If
    End Sub

End Class
