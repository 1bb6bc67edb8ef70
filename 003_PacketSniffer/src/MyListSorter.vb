''' <summary>
''' Sorts ListView rows by one column, chosen by coltosort, in the direction set by Sortup. Column 0
''' is compared as a number built from its colon-separated byte values, and every other column as
''' case-insensitive text.
''' </summary>
Public Class MyListSorter
    Implements System.Collections.IComparer
    Private objectcompare As System.Collections.CaseInsensitiveComparer
    ''' <summary>
    ''' Index of the subitem to compare; 0 selects the numeric comparison.
    ''' </summary>
    Public coltosort As Integer
    Public Sortup As Boolean

    Public Sub New()
        objectcompare = New System.Collections.CaseInsensitiveComparer()
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim listviewX As System.Windows.Forms.ListViewItem = CType(x, System.Windows.Forms.ListViewItem)
        Dim listviewY As System.Windows.Forms.ListViewItem = CType(y, System.Windows.Forms.ListViewItem)

        Dim compareResult As Integer
        If (coltosort = 0) Then
            ' Each part is read as a byte and folded in base 256, so "1:2" becomes 1*256+2 = 258.
            Dim AddrArrX As String() = listviewX.SubItems(coltosort).Text.Split(":"c)
            Dim AddrArrY As String() = listviewY.SubItems(coltosort).Text.Split(":"c)
            Dim AddressXInt As Long = 0
            Dim AddressYInt As Long = 0

            For Each innerAddr As String In AddrArrX
                ' A part that is not a number from 0 to 255 throws and is skipped, leaving the
                ' running value unchanged.
                Try
                    AddressXInt = AddressXInt * 256 + Convert.ToByte(innerAddr)
                Catch ex As Exception
                End Try
            Next

            For Each innerAddr As String In AddrArrY
                Try
                    AddressYInt = AddressYInt * 256 + Convert.ToByte(innerAddr)
                Catch ex As Exception
                End Try
            Next

            compareResult = AddressXInt.CompareTo(AddressYInt)
        Else
            compareResult = objectcompare.Compare(listviewX.SubItems(coltosort).Text, listviewY.SubItems(coltosort).Text)
        End If

        If (Sortup = True) Then
            Return compareResult
        Else
            ' Negating the result turns ascending order into descending.
            Return -compareResult
        End If
    End Function
End Class
