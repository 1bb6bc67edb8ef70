''' <summary>
''' Base packet model. The byte-level decoding members here return defaults and are overridden per
''' protocol.
''' </summary>
Public Class GenericPacket
    Public Enum t_cmd   'Command Line Interpreters
        CMD_BREAK = 1
        CMD_OTHER_MSG = 2
        CMD_ERROR_PACKET = 3
        CMD_TEST_MESSAGE = 4
        CMD_UNKNOWN = 5
        FRAME_ERROR = CMD_ERROR_PACKET
        NO_QUERY = 6
    End Enum

    Public Enum command
        break = t_cmd.CMD_BREAK
        portname = t_cmd.CMD_OTHER_MSG
        notifymsg = t_cmd.CMD_TEST_MESSAGE
    End Enum

    Public Enum check_type
        c_NONE
        c_CRC
        c_CHKSUM
        c_EOT
        c_LC3_NO_ACK
        c_LC3_APP_ACK
        c_LC3_NET_ACK
        c_LC3_NETAPP_ACK

    End Enum


    ''' <summary>
    ''' The network that the packet is associated with
    ''' </summary>
    Public network As GenericNetwork
    ''' <summary>
    ''' The dataunion is used when we need to access to packet as a character array
    ''' This is useful during the decoding process, but should not be useful later
    ''' </summary>
    Public dataunion As dataunion_type
    ''' <summary>
    ''' Break up the packet in to a raw serial packet (as close to the actual packet coming from the
    ''' Network as possible.  It is very inefficient, so it should only be used for the dissection process.
    ''' </summary>
    Public packetdata(255) As Byte
    Public cmd As Integer


    Public Enum t_channel_cmd
        CMD_Fadeto_ch = &H1
        CMD_Fadeto_gr = &H2
        CMD_readback_ch = 3
        CMD_readback_gr = 4

        CMD_blinkwarn_ch = 5
        CMD_blinkwarn_gr = 6

        TRK_readback = &H100
        TRK_simulate = &H101
    End Enum

    Class ChannelCommand
        Public Channel As Integer
        Public Value As Integer
        Public faderate As Integer
        Public start_value As Integer
        Public priority As Integer

        Public command As t_channel_cmd
        Public starttime As DateTime

        ''' <summary>
        ''' Outside a running fade, this returns start_value before starttime and Value once
        ''' faderate has elapsed. In between it moves by 255 times the elapsed fraction and stops at
        ''' Value. For example, start 0, Value 200 and faderate 1000 at 400 ms gives 0 + 255 × 0.4 =
        ''' 102. Because the step is always the full 255 range, any change smaller than 255 reaches
        ''' Value before faderate ends.
        ''' </summary>
        Public Function current_value() As Integer
            If DateTime.Now < starttime Then Return start_value
            Dim increment As Integer

            Dim timepassed As TimeSpan = DateTime.Now - starttime
            ' With faderate 0, cvtfade is zero and this branch is taken immediately, so no
            ' division by zero occurs.
            If timepassed >= cvtfade() Then
                current_value = Value
            Else

                If Value > start_value Then
                    'Ramp up
                    increment = 255
                    Try
                        ' The Double result is converted to Integer on assignment, which rounds
                        ' rather than truncates.
                        current_value = start_value + increment * (timepassed.Ticks / cvtfade.Ticks)
                    Catch ex As Exception
                        current_value = Value
                    End Try

                    'if we are ramping up, make sure we did not go over our target
                    If Value < current_value Then current_value = Value
                Else
                    'Ramp down
                    increment = -255
                    current_value = start_value + increment * (timepassed.Ticks / cvtfade.Ticks)

                    'if we are ramping down, make sure we did not go under our target
                    If Value > current_value Then current_value = Value
                End If
            End If

            'Else load the fade, and the current time
            'Calculate the changevalue as a percentage of change/fade
            If current_value < 0 Then current_value = 0


        End Function
        Public Function cvtfade() As TimeSpan
            ' faderate is read as milliseconds.
            Return New TimeSpan(0, 0, 0, 0, faderate)
        End Function
    End Class

    Public Overridable Function GetChannelCommands() As List(Of ChannelCommand)
        Return New List(Of ChannelCommand)
    End Function


    ''' <summary>
    ''' Define how many bytes should to be read in before the process repeats
    ''' </summary>
    ''' <remarks></remarks>
    Public datacount As Short

    'We are looking to see if this packet is a query
    Public isquery As Boolean


    'We force the display of the packet to appear on the display
    Public force_disp As Boolean

    'Filter Pre/Post fire
    Public Filter_Prefire As Integer = 0
    Public Filter_Postfire As Integer = 0



    ''' <summary>
    ''' Allign all the columns for the packet display
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function ToString() As String
        ' Four semicolon-separated columns padded to 32, 20 and 40 characters, so lines align in a
        ' fixed-width view.
        Return String.Format("{0,-32};{1,-20};{2,-40};{3}", timestring, TextAddress(), Text, Raw)
    End Function
    ''' <summary>
    ''' All pertinent information about the packet presented in a short clipping
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Function ShortString() As String
        Return ToString()
    End Function


#Region "Process"
    Public pkttime As DateTime


    ''' <summary>
    ''' We display the time in a nicely allinged packet
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable ReadOnly Property timestring() As String
        Get
            ' The DateTime is converted implicitly to a String, so its format follows the current
            ' culture.
            Return pkttime
        End Get
    End Property
    ''' <summary>
    ''' Initialize the current packet feed
    ''' </summary>
    ''' <remarks></remarks>

    Overridable Sub Start_Packet()
        ' -1 marks cmd and both addresses as unset. TextAddress shows "N/A" for an unset source.
        cmd = -1
        i_SourceID = -1
        i_DestID = -1

        isquery = False
        pkttime = Now
        force_disp = False

    End Sub
    ''' <summary>
    ''' Pass the next byte to the packet processor
    ''' Return false if the packet is complete.  Otherwise, return true if the packet is still
    ''' being transmitted.
    ''' </summary>
    ''' <param name="data">
    ''' Address of the next data byte to be read in
    ''' </param>
    ''' <returns>
    ''' True:  If there are more characters forthcoming
    ''' False:  If we are know done processing the packet
    ''' </returns>
    ''' <remarks></remarks>
    Overridable Function process_packet(ByRef data As Byte) As Boolean
        Return True
    End Function

    Overridable Function valid_packet() As Boolean
        Return False
    End Function
#End Region

#Region "Packet Information"
    Private i_SourceID As Integer
    Overridable Property SourceID() As Integer
        Get
            Return i_SourceID
        End Get
        Set(ByVal value As Integer)
            i_SourceID = value
        End Set
    End Property
    Private i_DestID As Integer
    Overridable Property DestID() As Integer
        Get
            Return i_DestID
        End Get
        Set(ByVal value As Integer)
            i_DestID = value
        End Set
    End Property

    Overridable Function TextAddress() As String
        If SourceID = -1 Then Return "N/A"
        Return SourceID.ToString()
    End Function

    Protected i_text As String
    Overridable Property Text() As String
        Get
            Return i_text
        End Get
        Set(ByVal value As String)
            i_text = value
        End Set
    End Property


    ''' <summary>
    ''' List of Commands that a packet has
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable ReadOnly Property Filterlist() As Dictionary(Of Integer, String)
        Get
            Dim tmp As New Dictionary(Of Integer, String)


            ' Key -1 matches the wildcard value that Isfilter accepts for Filter.cmd.
            tmp.Add(-1, "All")
            tmp.Add(t_cmd.CMD_BREAK, "BREAK Message")
            tmp.Add(t_cmd.CMD_OTHER_MSG, "Other Message")
            tmp.Add(t_cmd.CMD_ERROR_PACKET, "Error Packet")
            tmp.Add(t_cmd.CMD_TEST_MESSAGE, "Test Message")

            Return tmp

        End Get
    End Property
    ''' <summary>
    ''' Determine if a packet should be filtered based on the Filter passed to it
    ''' </summary>
    ''' <param name="Filter">
    ''' The current filter that is going to be applied
    ''' </param>
    ''' <returns>
    ''' True:  The packet should be dropped
    ''' False: The packet should be passed
    ''' </returns>
    ''' <remarks></remarks>
    Overridable Function Isfilter(ByVal Filter As GenericFilter.filteritem) As Boolean
        ' Matches when the command agrees or the filter command is -1, the network is the same
        ' object reference, and the address matches. Filter.address -1 accepts any address. DestID
        ' counts only when sourceaddressonly is False. Or and And evaluate every operand.
        If (cmd = Filter.cmd Or Filter.cmd = -1) And
        network Is Filter.network And (Filter.address = -1 Or (DestID = Filter.address And Filter.sourceaddressonly = False) Or SourceID = Filter.address) Then Return True

        Return False
    End Function
    Overridable Property Data As Byte()
        Get
            ' The base class throws on both get and set, so a subclass must override Data before
            ' it is used.
            Throw New Exception("Not Implemented")
        End Get
        Set(ByVal value As Byte())
            Throw New Exception("Not Implemented")
        End Set
    End Property

#End Region

#Region "Creation"

    Public Sub New(ByVal net As GenericNetwork)
        network = net
        ' Start_Packet replaces this with -1, so a new packet starts with cmd -1.
        cmd = t_cmd.CMD_UNKNOWN
        Start_Packet()
    End Sub
    Public Sub New()
        network = Nothing
        cmd = t_cmd.CMD_UNKNOWN
        Start_Packet()
    End Sub


#End Region

    Public Raw As String
    Private i_Packet() As Byte = {0}


End Class
