''' <summary>
''' Explicit integer values keep stored settings meaning the same layer.
''' </summary>
Public Enum PhysicalLayerTypes As Integer
    Ethernet = 0
    Kvaser = 1
    Serial = 2
    UseDefault = 3
End Enum

Public Enum ClientType As Integer
    SectornetPCApplication = 0
    GreenHDUApplication = 1
    GreenPhoneHome = 2
    UseDefault = 3
End Enum
