' Builds a text message for the last Win32 error. FormatMessage fills an ANSI byte buffer, and the
' buffer is turned into a String by pairing lead and trail bytes by hand.
Option Strict On
Module modGetDLLErrorMessage
    Private Declare Function GetLastError Lib "kernel32" Alias "GetLastError" () As Integer
    Private Declare Function FormatMessage Lib "kernel32" Alias "FormatMessageA" (ByVal dwFlags As Integer, ByRef lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByRef lpBuffer As Byte, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer

    Public Function GetDLLErrorMessage() As String
        Dim cBuffer As Byte()
        Dim cFlags As Integer
        Dim iSource As Integer
        ' The error code is read first, before any other call can reset the thread's last error.
        Dim nError As Integer = GetLastError()
        ' Indexes 0 to &H3FF give 1024 bytes, which matches the &H400 size passed to
        ' FormatMessage.
        ReDim cBuffer(&H3FF)
        cFlags = &H1200
        iSource = 0
        FormatMessage(cFlags, iSource, nError, 0&, cBuffer(0), &H400, 0&)
        Return "error no." & nError & vbCr & ByteArrayToString(cBuffer)
    End Function

    Private Function ByteArrayToString(ByVal ByteArray() As Byte) As String
        Dim I As Integer
        Dim StrBuf As String = ""
        For I = LBound(ByteArray) To UBound(ByteArray)
            ' A byte from &H80 to &H9F or from &HE0 up is taken as the first of a two-byte
            ' character and joined with the next byte.
            If ((ByteArray(I) And &HF0) = &H80 Or (ByteArray(I) And &HF0) = &H90 Or ByteArray(I) >= &HE0) Then
                ' For example, &H82 followed by &HA0 gives &H82A0 = 33440, which UShortToSShort
                ' turns into 33440 − 65536 = −32096 for Chr.
                StrBuf = StrBuf & Chr(UShortToSShort(ByteArray(I) * &H100 + ByteArray(I + 1)))
                I = I + 1
            Else
                StrBuf = StrBuf & Chr(ByteArray(I))
            End If
        Next
        ' Only the text up to the first null is kept, and the rest of the zero-filled buffer is
        ' dropped.
        Return StrBuf.Substring(0, InStr(1, StrBuf, vbNullChar) - 1)
    End Function

    Private Function UShortToSShort(ByVal UIntValue As Integer) As Short
        If UIntValue >= &H8000 Then
            Return CType(UIntValue - &H10000, Short)
        Else
            Return CType(UIntValue, Short)
        End If
    End Function
End Module
