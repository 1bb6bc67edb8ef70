Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' Reassembles fragmented messages per fragment key, drops excluded or foreign unicast traffic, and
''' passes complete messages to a subnet input buffer.
''' </summary>
Class ReplyBuffer
    Private Lookup As DataLinkLayerCollection
    Private Shared OBJSingle As ReplyBuffer
    Private Shared IsCreated As Boolean = False
    ''' <summary>
    ''' Holds at most one partly assembled message per fragment key.
    ''' </summary>
    Private FragmentBag As New SortedList(Of UInt32, DataLLMSG)
    Private Shared receivedMessageCount As Integer = 0

    'if satck errors occur we are going to populate this error event
    Public Event StackError(ByVal MsgDesc As String, ByVal ErrorCode As Integer)

    Public Sub New(ByVal myLookup As DataLinkLayerCollection)
        Lookup = myLookup
    End Sub

    ''' <summary>
    ''' Validate the Messages,and send them to sub Credit Module
    ''' Note: If there is more than 1 subnet then DEBUG that part will lookup to fin sub credit
    ''' </summary>
    ''' <param name="iD"></param>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Sub SendToSubnet(ByVal ID As Integer, ByVal msg As Byte())
        Try
            'filter out messages by ID that might need extra consideration go here
            If IsExcludedMessage(ID) Then
                Return
            End If

            ' A Nothing msg throws here; like every failure in this method, it is reported through
            ' StackError rather than rethrown.
            Dim message As New DataLLMSG(ID, msg, msg.Count)

            Dim s As UInt32 = message.getFragmentKey

            'if we are a start of a message, then start the reassembly process
            If message.G_SequenceNumberStartBit = True Then
                ' A start fragment with sequence number 15 is a single-frame message and falls
                ' through to delivery; any other number begins reassembly.
                If message.G_SequenceNumber <> 15 Then

                    ' A new start discards an unfinished message with the same key, so fragments
                    ' of a restarted transfer are not mixed; Add would also throw on a duplicate
                    ' key.
                    If FragmentBag.ContainsKey(s) Then
                        FragmentBag.Remove(s)
                    End If

                    FragmentBag.Add(s, message)

                    Return
                End If

            Else
                If FragmentBag.ContainsKey(s) Then
                    ' InsertFragment returns the combined message, which replaces the stored
                    ' entry.
                    FragmentBag(s) = FragmentBag.Item(s).InsertFragment(message)

                    'we have a continue or end of message
                    If message.G_SequenceNumber = 15 Then
                        message = FragmentBag.Item(s)
                        FragmentBag.Remove(s)
                    Else
                        Return
                    End If

                Else
                    ' A continuation with no stored start cannot be assembled and is dropped.
                    Console.WriteLine("Missing start of message")
                    Return
                End If

            End If

            'a unicast message that is not addressed to us is dropped
            If message.Destination.AddressType = LumaCanAddress.AddressTypes.Unicast And message.Destination <> NetworkInteraction.GetObject(Nothing, ClientType.UseDefault, 1, 0, 0).AddressFrom Then
                Return
            End If

            ' Serializes subnet lookup and the shared receive counter across callers.
            SyncLock Lookup.lockstateLock

                ' Without a multicast subnet, routing is by source address; otherwise every
                ' message goes to the multicast subnet.
                If Lookup.mcastsubnet Is Nothing Then
                    Dim Dlink As DataLinkLayer = Lookup.FindSubnet(message.Source, 0)
                    receivedMessageCount += 1
                    Console.WriteLine("rx Pkt - source address: {0} received message count: {1}", Dlink.Name, receivedMessageCount)
                    Dlink.InputBufferInsert(message)
                Else

                    receivedMessageCount += 1
                    Console.WriteLine("rx Pkt - source address: {0} received message count: {1}", Lookup.mcastsubnet.Name, receivedMessageCount)
                    Lookup.mcastsubnet.InputBufferInsert(message)

                End If
            End SyncLock    'releases the locks

        Catch ex As Exception
            ' Every exception is reported with DuplicateStackError, which is 0.
            RaiseEvent StackError("ErrorInSendToSubnet: " & ex.ToString, StackErrorCodes.LumaCanError.DuplicateStackError)
        End Try

    End Sub

    ''' <summary>
    ''' Non-GreenHDUApplication clients never exclude anything.
    ''' </summary>
    Friend Shared Function IsExcludedMessage(ByVal ID As Integer) As Boolean

        If NetworkInteraction.clntType = ClientType.GreenHDUApplication Then
            'ignore all assignments but those coming from the credit module

            Dim Priority As Byte = CByte((ID >> 23) And &HF)
            ' Priority is bits 23-26 and destination type bits 19-22; for example ID &H2000000
            ' gives priority 4.
            Dim Dest_Type As Byte = CByte((ID >> 19) And &HF)

            'CAN message ExcludedMessage
            If (Priority = 4 Or Priority = 8) And Dest_Type = 2 Then      'Msg Pri low HR2       'this is the HR timer calibration message
                Return True
            End If

        End If

        Return False

    End Function

    Private Function ToBin(ByVal x As Long) As String
        'Steps: 
        '   1. x Mod 2, will either give remainder of 1 or 0
        '   2. x = x \ 2
        '   3. if x >=1, repeat loop
        Dim result As String = ""  'Result string

        ' The loop runs at least once, so 0 gives "0"; a negative value stops after one digit.
        Do  'Do until x<1
            If x Mod 2 <> 0 Then result = "1" & result Else result = "0" & result   'Prepend either a 1 or 0 each time result is being evaluated
            x = x \ 2   'x shifts one bit to right each time you run this
        Loop Until x < 1

        Return result
    End Function

End Class
