''' <summary>
''' The Interface specific to a can hardware implimentation.
''' </summary>
Public Interface IPhysical
    Inherits ManagedLumaCANWrapper.IPhysical

End Interface
