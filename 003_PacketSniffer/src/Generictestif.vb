''' <summary>
''' Packet source that a GenericFilter listens to instead of the networks when custom_filter is on.
''' </summary>
Public Class Generictestif
    Public Shared Event eL3_customfilter(ByVal packet As GenericPacket)
End Class
