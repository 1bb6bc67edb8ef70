''' <summary>
''' Parses Motorola S-record text lines into address and data bytes. clsBinaryData turns one S1 or
''' S2 line into an address, a data byte array and a checksum verdict, and clsSRecordFile reads a
''' whole file line by line, keeping one clsBinaryData per S1 or S2 line. A load call first runs
''' ReadHeader, which sets the type, byte count and address and starts the running checksum sum; the
''' load method then reads the data bytes and compares the trailing checksum byte. GetSRecordType
''' classifies a line by its first two characters and serves both the file loop and ReadHeader.
''' Lines of other types are only counted, not stored.
''' </summary>
Friend Class clsBinaryData
    ''' <summary>
    ''' These are character offsets into the line: chars 0-1 hold the type, 2-3 the count, and the
    ''' address starts at char 4. Data starts at char 8 after a 4-hex-digit S1 address, or at char
    ''' 10 after a 6-hex-digit S2 address.
    ''' </summary>
    Private Const constCountLocation As Integer = 2
    Private Const constAddressLocation As Integer = 4
    Private Const constS1DataLocation As Integer = 8
    Private Const constS2DataLocation As Integer = 10
    Private Const constCountLength As Integer = 2
    Private Const constS1AddressLength As Integer = 4
    Private Const constS2AddressLength As Integer = 6
    Private Const constS1AddressBytes As Integer = 2
    Private Const constS2AddressBytes As Integer = 3
    Private Const constChecksumBytes As Integer = 1
    Private Const constByteLength As Integer = 2
    Private Const constBase16 As Integer = 16
    ''' <summary>
    ''' Masking with 255 keeps only the low byte of the running sum, which is all the checksum
    ''' compares.
    ''' </summary>
    Private Const constChecksumMask As Byte = 255

    Private _strSRecord As String
    Private _Type As clsSRecordFile.enumSRecordType = clsSRecordFile.enumSRecordType.Unknown
    Private _intCount As Integer = 0
    Private _intAddress As Integer = 0
    ''' <summary>
    ''' This is the running sum of the count, address and data bytes, added in by ReadHeader and the
    ''' load loops.
    ''' </summary>
    Private _intChecksum As Integer = 0
    Private _data() As Byte
    Private _valid As Boolean = False

    Public Property strSRecord() As String
        Get
            Return _strSRecord
        End Get
        Set(ByVal Value As String)
            _strSRecord = Value
        End Set
    End Property


    Public ReadOnly Property ByteCount() As Integer
        Get
            ' This counts data bytes only, not address or checksum bytes; before any load _data is
            ' Nothing, so reading it then fails.
            Return _data.Length
        End Get
    End Property


    Public ReadOnly Property Address() As Integer
        Get
            Return _intAddress
        End Get
    End Property


    Public Property Type() As clsSRecordFile.enumSRecordType
        Get
            Return _Type
        End Get
        Set(ByVal Value As clsSRecordFile.enumSRecordType)
            _Type = Value
        End Set
    End Property


    Public ReadOnly Property Data() As Byte()
        Get
            Return _data
        End Get
    End Property


    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _valid
        End Get
    End Property


    ''' <summary>
    ''' Returns the address as four bytes, least significant first; for example 0x012345 gives 45,
    ''' 23, 01, 00.
    ''' </summary>
    Public ReadOnly Property AddressBytes() As Byte()
        Get
            Dim intLoop As Integer
            Dim bytAddressBytes(3) As Byte
            Dim intTempAdd As Integer

            bytAddressBytes(0) = &H0
            bytAddressBytes(1) = &H0
            bytAddressBytes(2) = &H0
            bytAddressBytes(3) = &H0

            intTempAdd = _intAddress
            For intLoop = 0 To 3
                bytAddressBytes(intLoop) = (intTempAdd And &HFF)
                intTempAdd = intTempAdd >> 8
            Next intLoop

            Return bytAddressBytes
        End Get
    End Property


    Public Function LoadS1Record(ByVal strData As String) As Boolean
        _strSRecord = strData
        Return LoadS1Record()
    End Function


    Public Function LoadS1Record() As Boolean
        Dim intLoop As Integer = 0
        Dim bytByte As Byte = 0

        ' Any exception while parsing lands in the empty Catch, so the function returns False, the
        ' Boolean default.
        Try
            If _strSRecord = "" Then Return False

            ReadHeader(_strSRecord)

            'Readin Data Bytes
            Array.Resize(_data, _intCount - constS1AddressBytes - constChecksumBytes)
            ' The count covers address, data and checksum bytes, so S1 data is count minus 3
            ' bytes; for example count 0x13 = 19 gives 16 data bytes at chars 8 to 39. When the
            ' loop ends, intLoop is one past the last index, so the next read takes the checksum
            ' pair right after the data.
            For intLoop = 0 To _intCount - constS1AddressBytes - constChecksumBytes - 1
                bytByte = Convert.ToByte(_strSRecord.Substring(constS1DataLocation + intLoop * constByteLength, constByteLength), constBase16)
                ' Each data byte joins the checksum sum before it is stored.
                _intChecksum += bytByte
                _data(intLoop) = bytByte
            Next intLoop

            'Readin Checksum
            bytByte = Convert.ToByte(_strSRecord.Substring(constS1DataLocation + intLoop * constByteLength, constByteLength), constBase16)

            'Test Checksum
            Return (TestChecksum(bytByte))
        Catch ex As Exception

        End Try
    End Function


    Public Function LoadS2Record(ByVal strData As String) As Boolean
        _strSRecord = strData
        Return LoadS2Record()
    End Function


    ''' <summary>
    ''' This works like LoadS1Record with a 3-byte address: data length is count minus 4, read from
    ''' char 10. There is no Try here, so a parse error reaches the caller.
    ''' </summary>
    Public Function LoadS2Record() As Boolean
        Dim intLoop As Integer = 0
        Dim bytByte As Byte = 0

        If _strSRecord = "" Then Return False

        ReadHeader(_strSRecord)

        'Readin Data Bytes
        Array.Resize(_data, _intCount - constS2AddressBytes - constChecksumBytes)
        For intLoop = 0 To _intCount - constS2AddressBytes - constChecksumBytes - 1
            bytByte = Convert.ToByte(_strSRecord.Substring(constS2DataLocation + intLoop * constByteLength, constByteLength), constBase16)
            _intChecksum += bytByte
            _data(intLoop) = bytByte
        Next intLoop

        'Readin Checksum
        bytByte = Convert.ToByte(_strSRecord.Substring(constS2DataLocation + intLoop * constByteLength, constByteLength), constBase16)

        'Test Checksum
        Return (TestChecksum(bytByte))
    End Function


    ''' <summary>
    ''' Fills _Type, _intCount and _intAddress and adds the count and address bytes to the checksum
    ''' sum, which both load methods need before reading data.
    ''' </summary>
    Private Sub ReadHeader(ByVal strData As String)
        Dim intLoop As Integer = 0
        Dim intAddressBytes As Integer = 0
        Dim byt As Byte = 0
        Dim cls As New clsSRecordFile

        'Get SRec. Type
        _Type = cls.GetSRecordType(strData)

        'Readin Byte Count
        _intCount = Convert.ToInt32(strData.Substring(constCountLocation, constCountLength), constBase16)
        ' The count byte itself is part of the checksum.
        _intChecksum += _intCount

        ' For types other than S1 or S2, the address is left as it was and no address bytes are
        ' added.
        Select Case Me.Type
            Case clsSRecordFile.enumSRecordType.S1
                'Readin Address
                _intAddress = Convert.ToInt32(strData.Substring(constAddressLocation, constS1AddressLength), constBase16)
                intAddressBytes = constS1AddressBytes

            Case clsSRecordFile.enumSRecordType.S2
                'Readin Address
                _intAddress = Convert.ToInt32(strData.Substring(constAddressLocation, constS2AddressLength), constBase16)
                intAddressBytes = constS2AddressBytes
        End Select
        'Read in Address Bytes
        For intLoop = 0 To intAddressBytes - 1
            ' The address is read again two hex chars at a time so each byte enters the checksum;
            ' for example the S1 address "1A2B" adds 0x1A and 0x2B.
            byt = Convert.ToInt32(strData.Substring(constAddressLocation + intLoop * constByteLength, constByteLength), constBase16)
            _intChecksum += byt
        Next
    End Sub

    'Test Checksum
    Private Function TestChecksum(ByVal RealChecksum As Byte) As Boolean
        ' The expected checksum is the ones' complement of the low byte of the sum; for example a
        ' sum of 0x1234 gives 0x34, and Not gives 0xCB. The result is also kept in _valid so that
        ' IsValid reports it.
        Dim byt As Byte = 0

        byt = (_intChecksum And constChecksumMask)
        byt = Not byt

        If RealChecksum = byt Then
            _valid = True
            Return True
        End If

        _valid = False
        Return False
    End Function
End Class

''' <summary>
''' Reads an S-record file and keeps the parsed S1 and S2 records in a Collection in file order.
''' </summary>
Friend Class clsSRecordFile

#Region " Declarations "
    ''' <summary>
    ''' This counts every line read, whatever its type.
    ''' </summary>
    Private _RecordCount As Integer = 0
    Private _SRecordFile As System.IO.StreamReader
    Private _strFilePath As String
    Private _data As New Collection


    ''' <summary>
    ''' Each value matches the digit after "S", and 999 marks any unrecognised prefix.
    ''' </summary>
    Public Enum enumSRecordType As Integer
        S0 = 0
        S1 = 1
        S2 = 2
        S3 = 3
        S5 = 5
        S7 = 7
        S8 = 8
        S9 = 9
        Unknown = 999
    End Enum


    Public ReadOnly Property DataCollection() As Collection
        Get
            Return _data
        End Get
    End Property


    Public ReadOnly Property Count() As Integer
        Get
            Return _data.Count
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Reads the file to its end, counting each line and parsing S1 and S2 lines into new
    ''' clsBinaryData objects. Any exception is rethrown after the reader is disposed.
    ''' </summary>
    Public Sub LoadFile(ByVal strFilePath As String)
        Dim constExtraRecord As Boolean = True
        Dim intLoop As Integer = 0
        Dim intS0count As Integer = 0
        Dim intS1count As Integer = 0
        Dim intS2count As Integer = 0
        Dim intS9count As Integer = 0
        Dim strLine As String
        Dim objBinData As clsBinaryData = New clsBinaryData

        Try
            _strFilePath = strFilePath
            _SRecordFile = New System.IO.StreamReader(_strFilePath)

            Do
                strLine = _SRecordFile.ReadLine
                ' ReadLine returns Nothing at end of file, which also ends the loop.
                If Not strLine Is Nothing Then

                    'Test SRecord Type
                    Select Case GetSRecordType(strLine.Substring(0, 2))
                        ' A line shorter than two characters makes Substring throw, which ends the
                        ' whole load through the rethrow.
                        Case enumSRecordType.S0 'SRecord S0
                            intS0count += 1

                        Case enumSRecordType.S1 'SRecord S1
                            intS1count += 1

                            ' A fresh object per line keeps each collection entry distinct.
                            objBinData = New clsBinaryData
                            If objBinData.Address <> &H0 AndAlso objBinData.ByteCount > 32 Then
                                Dim intByteCount As Integer = objBinData.ByteCount
                            End If

                            'Load SRecord
                            Select Case objBinData.LoadS1Record(strLine)
                                ' The record is added below whether or not the checksum matched,
                                ' so callers can tell bad lines apart only through IsValid.
                                Case Is = False
                                    'Failed to Load SRecord
                                Case constExtraRecord

                            End Select

                            'Add to the collection
                            _data.Add(objBinData)

                        Case enumSRecordType.S2 'SRecord S2
                            intS2count += 1

                            ' A fresh object per line keeps each collection entry distinct, as in
                            ' the S1 branch.
                            objBinData = New clsBinaryData
                            If objBinData.Address <> &H0 AndAlso objBinData.ByteCount > 32 Then
                                Dim intByteCount As Integer = objBinData.ByteCount
                            End If

                            'Load SRecord
                            Select Case objBinData.LoadS2Record(strLine)
                                ' As with S1, a failed S2 load is still added to the collection.
                                Case Is = False
                                    'Failed to Load SRecord
                                Case constExtraRecord

                            End Select

                            'Add to the collection
                            _data.Add(objBinData)

                        ' S3 and the remaining types are recognised but store nothing.
                        Case enumSRecordType.S3 '32-bit addresses
                            'This is not supported

                        Case enumSRecordType.S5

                        Case enumSRecordType.S7 'Execute Program

                        Case enumSRecordType.S8

                        Case enumSRecordType.S9
                            intS9count += 1

                        Case enumSRecordType.Unknown

                    End Select

                    _RecordCount += 1
                End If
            Loop Until strLine Is Nothing

            ' The Finally block disposes the reader again, so it is released on both the normal
            ' and the error path.
            _SRecordFile.Close()

        Catch ex As Exception

            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        Finally
            If _SRecordFile IsNot Nothing Then _SRecordFile.Dispose()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Accepts either a whole line or just its first two characters, since only those two are
    ''' compared. The match is case-sensitive, so "s1" gives Unknown, and input shorter than two
    ''' characters throws.
    ''' </summary>
    Public Function GetSRecordType(ByVal strFirst2 As String) As enumSRecordType
        Dim SRecordType As enumSRecordType = enumSRecordType.Unknown
        Dim STypeNo As String

        STypeNo = strFirst2.Substring(0, 2)

        'Get SRecord Type from first 2 charaters
        If STypeNo = "S0" Then
            SRecordType = enumSRecordType.S0
        ElseIf STypeNo = "S1" Then
            SRecordType = enumSRecordType.S1
        ElseIf STypeNo = "S2" Then
            SRecordType = enumSRecordType.S2
        ElseIf STypeNo = "S3" Then
            SRecordType = enumSRecordType.S3
        ElseIf STypeNo = "S5" Then
            SRecordType = enumSRecordType.S5
        ElseIf STypeNo = "S7" Then
            SRecordType = enumSRecordType.S7
        ElseIf STypeNo = "S8" Then
            SRecordType = enumSRecordType.S8
        ElseIf STypeNo = "S9" Then
            SRecordType = enumSRecordType.S9
        Else
            SRecordType = enumSRecordType.Unknown
        End If

        Return SRecordType
    End Function

End Class
