' Swaps the window-class cursor for one loaded from a file through SetClassLong, keeping the first
' displaced handle so that an empty path can restore it.
Option Strict On
Module modChangeCursor
    Private Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As Integer
    Private Declare Function SetClassLong Lib "user32" Alias "SetClassLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Sub SetLastError Lib "kernel32" Alias "SetLastError" (ByVal dwErrCode As Integer)
    Private Declare Function GetLastError Lib "kernel32" Alias "GetLastError" () As Integer

    Private Const GCL_HCURSOR As Integer = -12
    Private mOldCur As Integer
    Private bChanged As Boolean = False

    Public Sub ChangeCursor(ByVal hWnd As Integer, ByVal CurPath As String)
        Dim hCur As Integer
        hCur = LoadCursorFromFile(CurPath & Chr(0))
        If CurPath = "" Then
            SetClassLong(hWnd, GCL_HCURSOR, mOldCur)
        Else
            ' Only the first change saves the displaced handle, so mOldCur keeps the original
            ' cursor across later swaps, and a zero return is treated as failure and reported.
            If bChanged = False Then
                mOldCur = SetClassLong(hWnd, GCL_HCURSOR, hCur)
                bChanged = True
                If mOldCur = 0 Then
                    MsgBox(GetDLLErrorMessage())
                End If
            Else
                SetClassLong(hWnd, GCL_HCURSOR, hCur)
            End If
        End If
    End Sub
End Module
