Public Class GenericNode 'This is a generic node, This is the baseclass for nodes from any full-up network

    Public propertydata As Nodeproperty 'Used by my test bench only
    Public parent As GenericNetwork
    Public node_id As Integer
    Public node_type As Integer
    Public node_type_text As String
    Public revision As String
    Public Lost_retry As Integer = 0

    'Used by SP3 to tell the Listview that Asset Protection needs its Elements 
    'Refreshed
    Public L3_updatenode As Boolean

    Public Overridable ReadOnly Property node_id_text() As String
        Get
            Return (node_id.ToString)
        End Get
    End Property

    'This routine simply decreases the Lost_retry count each time a request to a node 
    'goes unanswered.
    Public Overridable Function CheckLost() As Boolean
        ' Lost_retry 0 means never queried, so the node is not tracked and never reported lost. At
        ' 1 it returns True without decrementing, so the node stays lost until removed.
        If Lost_retry > 1 Then

            Lost_retry -= 1
            Return False

        ElseIf Lost_retry = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function ToString() As String
        Return node_type_text & " ID=" & node_id_text
    End Function

    Default Public Overridable ReadOnly Property Displayitems(ByVal index As Integer) As String
        Get
            Return "N/A"
        End Get
    End Property
    Public Overridable Sub Query_AllProperties()
        MsgBox("Don't know how to Query All Properties")
    End Sub
    Public Overridable Sub Process_L3()

    End Sub
    Public Overridable ReadOnly Property DisplayProperty(ByVal index As Integer) As String
        Get
            Return "Not Assigned"
        End Get
    End Property

#Region "Packet I/O Functions"
    Public Overridable Sub process_packet(ByRef Packet As PacketSniffer.GenericPacket)
        ' A query addressed to this node arms or shortens the countdown.
        If ((Packet.DestID = node_id) And (Packet.isquery = True)) Then
            ' Example: after a reply the count is 300, and each unanswered query takes 60 off:
            ' 240, 180, 120, 60, then 1 because 60 is not above 61.
            If (Lost_retry = 0) Then
                Lost_retry = 3
            ElseIf (Lost_retry > 61) Then
                Lost_retry -= 60
            Else
                Lost_retry = 1 'here we set the count down time
            End If
        End If

        ' Checked after the query branch, so a packet from this node always leaves the count at
        ' 300.
        If Packet.SourceID = node_id Then Lost_retry = 300
    End Sub
#Region "Database Items Description"

    Public Overridable Function getDatabaseType(ByVal ParamArray cmd2() As Byte) As Integer
        Throw New Exception("Not Implemented")
    End Function
    Public Overridable Sub ResetStatistics()
        Throw New Exception("Not Implemented")
    End Sub

    ''' <summary>
    ''' Returns 0 unless overridden.
    ''' </summary>
    Public Overridable Function getDatabasenumber(ByVal ParamArray cmd2() As Byte) As UInteger

    End Function
    Public Overridable Function getDatabasetext(ByVal ParamArray cmd2() As Byte) As String
        Throw New Exception("Not Implemented")
    End Function
    Public Overridable Sub setDatabasetext(ByVal length As Byte, ByVal text As String, ByVal ParamArray cmd2() As Byte)
        Throw New Exception("Not Implemented")
    End Sub

    Public Overridable Sub setDatabasenumber(ByVal length As Byte, ByVal number As UInt16, ByVal ParamArray cmd2() As Byte)
        Throw New Exception("Not Implemented")
    End Sub
#End Region
#End Region
End Class
