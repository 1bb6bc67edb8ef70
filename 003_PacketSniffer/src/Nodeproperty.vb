''' <summary>
''' A node's properties as seen on the bus, keyed by property address, and the names given to
''' addresses.
''' </summary>
Public Class Nodeproperty
    Public namedic As New Dictionary(Of String, Byte())
    Private props As New Dictionary(Of String, Object)
    Private node As GenericNode

    Public Sub New(ByVal owner As GenericNode)
        node = owner
    End Sub

    ''' <summary>
    ''' Returns Nothing for an address not published yet.
    ''' </summary>
    Public Function SearchProp(ByVal address() As Byte) As Object
        Dim prop As Object = Nothing
        SyncLock props
            props.TryGetValue(BitConverter.ToString(address), prop)
        End SyncLock
        Return prop
    End Function

    Public Sub publish(ByVal prop As Object, ByVal address() As Byte)
        SyncLock props
            props(BitConverter.ToString(address)) = prop
        End SyncLock
        SyncLock node
            node.L3_updatenode = True
        End SyncLock
    End Sub

    Public Sub addproperty(ByVal name As String, ByVal address() As Byte)
        namedic(name) = address
    End Sub
End Class
