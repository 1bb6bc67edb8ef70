Class ToBinary
    ''' <summary>
    ''' Returns size bits starting at bit position; for example 180 (10110100), position 2, size 3
    ''' gives 45 And 7 = 5.
    ''' </summary>
    Public Function GetValue2(ByVal message As Integer, ByVal position As Integer, ByVal size As Integer) As Integer
        Return (message >> position) And (Math.Pow(2, size) - 1)
    End Function


    Public Function ToBin(ByVal x As Long) As String
        'Steps: 
        '   1. x Mod 2, will either give remainder of 1 or 0
        '   2. x = x \ 2
        '   3. if x >=1, repeat loop
        Dim result As String = ""  'Result string

        Do  'Do until x<1
            If x Mod 2 <> 0 Then result = "1" & result Else result = "0" & result   'Prepend either a 1 or 0 each time result is being evaluated (and then appeded to the front of the entire string)
            x = x \ 2   'x shifts one bit to right each time you run this
        Loop Until x < 1

        ' Pads to at least 8 digits, so 5 becomes "00000101"; longer results are kept whole.
        If result.Length < 8 Then
            Do Until result.Length >= 8
                result = "0" & result   'add a zero to front of result until result = to a byte protocol
            Loop
        End If
        Return result
    End Function
End Class
