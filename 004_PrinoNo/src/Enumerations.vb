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

''' <summary>
''' Error codes the physical layers pass with CanStackError.
''' </summary>
Public Enum CanStackErrorType As Integer
    wait = 2
    fault = 32
End Enum
