''' <summary>
''' A subnet and node on the bus. Two addresses are equal when subnet and node match, so an
''' address can key a dictionary; LastTimeSent and RetryAttempts are retry bookkeeping only.
''' </summary>
Public Class LumaCanAddress
    Public Enum AddressTypes
        Unicast
        MultiCast
        AllBroadCast
        SubnetBroadCast
    End Enum

    Public Property Subnet As Integer
    Public Property NodeId As Integer
    Public Property LastTimeSent As Date
    Public Property RetryAttempts As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal NodeId As Integer, ByVal Subnet As Integer)
        Me.NodeId = NodeId
        Me.Subnet = Subnet
    End Sub

    ''' <summary>
    ''' Node 255 on subnet 255 is every node, node 255 alone a whole subnet and node 254 a
    ''' multicast (LumaCANTranslate.MsgTypeHotKeys).
    ''' </summary>
    Public ReadOnly Property AddressType As AddressTypes
        Get
            If NodeId = LumaCANTranslate.MsgTypeHotKeys.BroadCast Then
                If Subnet = LumaCANTranslate.MsgTypeHotKeys.BroadCast Then Return AddressTypes.AllBroadCast
                Return AddressTypes.SubnetBroadCast
            End If
            If NodeId = LumaCANTranslate.MsgTypeHotKeys.MultiCast Then Return AddressTypes.MultiCast
            Return AddressTypes.Unicast
        End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As LumaCanAddress = TryCast(obj, LumaCanAddress)
        Return other IsNot Nothing AndAlso other.Subnet = Subnet AndAlso other.NodeId = NodeId
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return (Subnet << 16) Xor NodeId
    End Function

    Public Shared Operator =(ByVal a As LumaCanAddress, ByVal b As LumaCanAddress) As Boolean
        Return Object.Equals(a, b)
    End Operator

    Public Shared Operator <>(ByVal a As LumaCanAddress, ByVal b As LumaCanAddress) As Boolean
        Return Not Object.Equals(a, b)
    End Operator
End Class

''' <summary>
''' This client's own address on the bus (NetworkInteraction.AddressFrom).
''' </summary>
Public Class LumacanDeviceAddress
    Public Property Subnet As Integer
    Public Property NodeId As Integer

    Public Shared Widening Operator CType(ByVal a As LumacanDeviceAddress) As LumaCanAddress
        Return New LumaCanAddress(a.NodeId, a.Subnet)
    End Operator
End Class
