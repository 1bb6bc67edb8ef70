''' <summary>
''' Checks that LumaCanAddress(5, 2) has NodeId 5 and Subnet 2, that equal addresses share one
''' dictionary key, and that a different NodeId makes two addresses unequal.
''' </summary>
Public Class LumaCanAddressTests
    <Fact>
    Public Sub EqualAddressesShareOneDictionaryEntry()
        Dim panels As New Dictionary(Of LumaCanAddress, String)
        panels(New LumaCanAddress(5, 2)) = "first"
        panels(New LumaCanAddress(5, 2)) = "second"
        Assert.Equal(1, panels.Count)
        Assert.Equal("second", panels(New LumaCanAddress With {.Subnet = 2, .NodeId = 5}))
        Assert.True(New LumaCanAddress(5, 2) <> New LumaCanAddress(6, 2))
    End Sub
End Class
