' Binds the native tmctl.dll functions through Declare statements and wraps some of them for
' String and array arguments. TmInitialize returns an id through its ByRef argument, and each
' other native function takes such an id first and returns an Integer status. The String wrappers
' box the text into an Object for the Object-typed declarations and convert the result back with
' CStr. The array wrappers go through private declarations of the same entry points, typed for
' Byte or Short arrays. main only calls TmInitialize.
Option Strict On
Option Explicit On

Imports Custom_Controls
Imports canlibCLSNET
Imports System.Runtime.InteropServices

Module tmctl
    ''' <summary>
    ''' TmInitialize, TmSend and TmFinish load the library from the relative path
    ''' Resources\tmctl.dll, while the other declarations give only the file name.
    ''' </summary>
    Declare Function TmInitialize Lib "Resources\tmctl.dll" Alias _
    "TmInitialize" (ByVal wire As Integer, ByVal adr As String, ByRef id As Integer) As Integer
    Declare Function TmSetIFC Lib "tmctl.dll" Alias _
    "TmSetIFC" (ByVal id As Integer, ByVal tm As Integer) As Integer
    Declare Function TmDeviceClear Lib "tmctl.dll" Alias _
    "TmDeviceClear" (ByVal id As Integer) As Integer
    Declare Function TmSend Lib "Resources\tmctl.dll" Alias _
    "TmSend" (ByVal id As Integer, ByVal msg As String) As Integer
    ''' <summary>
    ''' The native TmSendByLength is reached as TmSendByLen, because in this module the name
    ''' TmSendByLength belongs to the String wrapper that calls it. TmSendOnlyBin, TmReceiveBin and
    ''' TmReceiveOnlyBin follow the same pattern.
    ''' </summary>
    Declare Function TmSendByLen Lib "tmctl.dll" Alias _
    "TmSendByLength" (ByVal id As Integer, ByRef msg As Object, ByVal blen As Integer) As Integer
    Declare Function TmSendSetup Lib "tmctl.dll" Alias _
    "TmSendSetup" (ByVal id As Integer) As Integer
    Declare Function TmSendOnlyBin Lib "tmctl.dll" Alias _
    "TmSendOnly" (ByVal id As Integer, ByRef msg As Object, ByVal blen As Integer, ByVal ed As Integer) As Integer
    Declare Function TmReceiveBin Lib "tmctl.dll" Alias _
    "TmReceive" (ByVal id As Integer, ByRef buf As Object, ByVal blen As Integer, ByRef rlen As Integer) As Integer
    Declare Function TmReceiveSetup Lib "tmctl.dll" Alias _
    "TmReceiveSetup" (ByVal id As Integer) As Integer
    Declare Function TmReceiveOnlyBin Lib "tmctl.dll" Alias _
    "TmReceiveOnly" (ByVal id As Integer, ByRef buf As Object, ByVal blen As Integer, ByRef rlen As Integer) As Integer
    Declare Function TmReceiveBlockHeader Lib "tmctl.dll" Alias _
    "TmReceiveBlockHeader" (ByVal id As Integer, ByRef rlen As Integer) As Integer
    Declare Function TmReceiveBlockData Lib "tmctl.dll" Alias _
    "TmReceiveBlockData" (ByVal id As Integer, ByRef buf As Object, ByVal blen As Integer, ByRef rlen As Integer, ByRef ed As Integer) As Integer
    Declare Function TmCheckEnd Lib "tmctl.dll" Alias _
    "TmCheckEnd" (ByVal id As Integer) As Integer
    Declare Function TmSetCmd Lib "tmctl.dll" Alias _
    "TmSetCmd" (ByVal id As Integer, ByVal cmd As String) As Integer
    Declare Function TmSetRen Lib "tmctl.dll" Alias _
    "TmSetRen" (ByVal id As Integer, ByVal flg As Integer) As Integer
    Declare Function TmGetLastError Lib "tmctl.dll" Alias _
    "TmGetLastError" (ByVal id As Integer) As Integer
    Declare Function TmGetDetailLastError Lib "tmctl.dll" Alias _
    "TmGetDetailLastError" (ByVal id As Integer) As Integer
    Declare Function TmCheckError Lib "tmctl.dll" Alias _
    "TmCheckError" (ByVal id As Integer, ByVal sts As Integer, ByVal msg As String, ByVal err_Renamed As String) As Integer
    Declare Function TmSetTerm Lib "tmctl.dll" Alias _
    "TmSetTerm" (ByVal id As Integer, ByVal eos As Integer, ByVal eot As Integer) As Integer
    Declare Function TmSetEos Lib "tmctl.dll" Alias _
    "TmSetEos" (ByVal id As Integer, ByVal eos As Integer) As Integer
    Declare Function TmSetTimeout Lib "tmctl.dll" Alias _
    "TmSetTimeout" (ByVal id As Integer, ByVal tmp As Integer) As Integer
    Declare Function TmSetDma Lib "tmctl.dll" Alias _
    "TmSetDma" (ByVal id As Integer, ByVal flg As Integer) As Integer
    Declare Function TmGetStatusByte Lib "tmctl.dll" Alias _
    "TmGetStatusByte" (ByVal id As Integer, ByRef sts As Byte) As Integer
    Declare Function TmFinish Lib "Resources\tmctl.dll" Alias _
    "TmFinish" (ByVal id As Integer) As Integer
    ''' <summary>
    ''' These private declarations bind the same entry points as TmReceiveBlockData, TmSendByLength
    ''' and TmSendOnly, but take typed arrays. On the receive pair, In and Out make the marshaller
    ''' copy the filled data back into the managed array.
    ''' </summary>
    Private Declare Function TmReceiveBlockDataS Lib "tmctl.dll" Alias _
    "TmReceiveBlockData" (ByVal id As Integer, <[In](), Out()> ByVal buf() As Short, ByVal blen As Integer, ByRef rlen As Integer, ByRef ed As Integer) As Integer
    Private Declare Function TmSendByLenArr Lib "tmctl.dll" Alias _
    "TmSendByLength" (ByVal id As Integer, ByVal msg() As Byte, ByVal blen As Integer) As Integer
    Private Declare Function TmReceiveBlockDataB Lib "tmctl.dll" Alias _
    "TmReceiveBlockData" (ByVal id As Integer, <[In](), Out()> ByVal buf() As Byte, ByVal blen As Integer, ByRef rlen As Integer, ByRef ed As Integer) As Integer
    Private Declare Function TmSendOnlyArr Lib "tmctl.dll" Alias _
    "TmSendOnly" (ByVal id As Integer, ByVal msg() As Byte, ByVal blen As Integer, ByVal ed As Integer) As Integer

    ''' <summary>
    ''' Returns the Integer status boxed as Object, so under Option Strict On callers must convert
    ''' it explicitly; rlen passes straight through ByRef.
    ''' </summary>
    Function TmReceive(ByVal id As Integer, ByRef buf As String, ByVal blen As Integer, ByRef rlen As Integer) As Object
        Dim temp As Object = buf
        Dim retVal As Integer = TmReceiveBin(id, temp, blen, rlen)
        ' buf takes whatever the native call left in temp, converted by CStr.
        buf = CStr(temp)
        Return retVal
    End Function

    ''' <summary>
    ''' Same shape as TmReceive, over the native TmReceiveOnly entry point.
    ''' </summary>
    Function TmReceiveOnly(ByVal id As Integer, ByRef buf As String, ByVal blen As Integer, ByRef rlen As Integer) As Object
        Dim temp As Object = buf
        Dim retVal As Integer = TmReceiveOnlyBin(id, temp, blen, rlen)
        buf = CStr(temp)
        Return retVal
    End Function

    ''' <summary>
    ''' The whole buf is passed to the call and filled in place.
    ''' </summary>
    Function TmReceiveBlock(ByVal id As Integer, ByRef buf() As Short, ByVal blen As Integer, ByRef rlen As Integer, ByRef ed As Integer) As Object
        ' blen is passed as given and is not compared with buf.Length, so callers keep it within
        ' the buffer; rlen and ed come back from the native call.
        Dim retval As Integer = TmReceiveBlockDataS(id, buf, blen, rlen, ed)
        Return retval
    End Function

    ''' <summary>
    ''' Same as TmReceiveBlock, for a Byte buffer.
    ''' </summary>
    Function TmReceiveBlockB(ByVal id As Integer, ByRef buf() As Byte, ByVal blen As Integer, ByRef rlen As Integer, ByRef ed As Integer) As Object
        ' As with the Short version, blen is not checked against buf, and the status comes back
        ' boxed as Object.
        Dim retVal As Integer = TmReceiveBlockDataB(id, buf, blen, rlen, ed)
        Return retVal
    End Function

    ''' <summary>
    ''' Returns the status as Integer, unlike the receive wrappers, which return Object.
    ''' </summary>
    Function TmSendByLength(ByVal id As Integer, ByVal msg As String, ByVal blen As Integer) As Integer
        Dim temp As Object = msg
        Dim retVal As Integer = TmSendByLen(id, temp, blen)
        msg = CStr(temp)
        Return retVal
    End Function

    ''' <summary>
    ''' The whole buf is passed to the call, with blen as given.
    ''' </summary>
    Function TmSendByLengthB(ByVal id As Integer, ByRef buf() As Byte, ByVal blen As Integer) As Integer
        Dim retVal As Integer = TmSendByLenArr(id, buf, blen)
        Return retVal
    End Function

    Function TmSendOnly(ByVal id As Integer, ByVal msg As String, ByVal blen As Integer, ByVal ed As Integer) As Integer
        Dim temp As Object = msg
        Dim retVal As Integer = TmSendOnlyBin(id, temp, blen, ed)
        msg = CStr(temp)
        Return retVal
    End Function

    ''' <summary>
    ''' Array counterpart of TmSendOnly; blen and ed pass unchanged to the private TmSendOnlyArr
    ''' declaration.
    ''' </summary>
    Function TmSendOnlyB(ByVal id As Integer, ByRef buf() As Byte, ByVal blen As Integer, ByVal ed As Integer) As Integer
        Dim retVal As Integer = TmSendOnlyArr(id, buf, blen, ed)
        Return retVal
    End Function

    Sub main()
        ' Makes only the initialization call, with wire 1 and address "1"; the returned status is
        ' not used.
        TmInitialize(1, "1", 1)
    End Sub
End Module
