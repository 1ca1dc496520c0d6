' Shared helpers for GDI and shell calls, colour-key copying between picture boxes, path and
' string splitting, a file existence test and small numeric conversions. The path helpers build on
' each other: GetAppPath uses GetDir, and RemoveDir subtracts GetDir's length. Both therefore need
' a path with at least one directory separator. One colour-key copy draws straight to the screen
' through device contexts, while the other builds a Bitmap and assigns it as the image.
Imports Microsoft.VisualBasic
Module modStd

    Public Declare Function GetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    Public Declare Function SetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer

    '呼び出し型関数宣言
    Public Function ShellExe(ByVal hwnd As Integer, ByVal Filename As String, Optional ByVal CmdArg As String = "")
        ' Opens the file with show mode 5 (SW_SHOW) and returns ShellExecute's integer result,
        ' boxed because ShellExe declares no return type.
        ShellExe = ShellExecute(hwnd, "open", Filename, CmdArg, "", 5)
    End Function
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer


    ''' <summary>
    ''' Pixels equal to ColorKey are skipped, so DestPic keeps whatever it showed there; the default
    ''' -1 takes the source's top-left pixel as the key.
    ''' </summary>
    Public Sub ColorKeyTrans(ByVal SrcPic As PictureBox, ByVal DestPic As PictureBox, Optional ByVal ColorKey As Integer = -1)
        Dim i As Integer, SrcDc As Integer, DestDc As Integer, x As Integer, y As Integer, rngH As Integer, rngW As Integer
        rngH = SrcPic.Height
        rngW = SrcPic.Width
        DestPic.Height = rngH
        DestPic.Width = rngW
        ' Drawing goes to the screen through CreateGraphics, so it is not kept and a repaint of
        ' DestPic erases it.
        Dim SrcG As Graphics = SrcPic.CreateGraphics, DestG As Graphics = DestPic.CreateGraphics
        SrcDc = SrcG.GetHdc.ToInt32
        DestDc = DestG.GetHdc.ToInt32
        If ColorKey = -1 Then ColorKey = GetPixel(SrcDc, 0, 0)
        For x = 0 To rngW - 1
            For y = 0 To rngH - 1
                i = GetPixel(SrcDc, x, y)
                If i <> ColorKey Then SetPixel(DestDc, x, y, i)
            Next y
        Next x
        ' Each HDC is released before its Graphics is disposed, since GetHdc locks the Graphics
        ' until then.
        SrcG.ReleaseHdc()
        DestG.ReleaseHdc()
        SrcG.Dispose()
        DestG.Dispose()
    End Sub
    Public Sub ColorKeyTrans2(ByVal SrcPic As PictureBox, ByVal DestPic As PictureBox, Optional ByVal ColorKey As Integer = -1)
        Dim x As Integer, y As Integer, rngH As Integer, rngW As Integer
        rngH = SrcPic.Height
        rngW = SrcPic.Width
        DestPic.Height = rngH
        DestPic.Width = rngW
        Dim SrcB As Bitmap, DestB As Bitmap
        ' Works on a copy of SrcPic.Image, so SrcPic must hold an image; the new DestB starts
        ' fully transparent and only non-key pixels are written.
        SrcB = New Bitmap(SrcPic.Image)
        DestB = New Bitmap(rngW, rngH)
        Dim RGB As Color
        If ColorKey = -1 Then
            RGB = SrcB.GetPixel(0, 0)
        Else
            ' A given key is read as a 32-bit ARGB value and compared through ToArgb, so its alpha
            ' byte must match too.
            RGB = Color.FromArgb(ColorKey)
        End If
        Dim S As Color
        ' The loops stop at the image's edge where SrcPic is larger, leaving the rest transparent.
        For x = 0 To Math.Min(rngW, SrcB.Width) - 1
            For y = 0 To Math.Min(rngH, SrcB.Height) - 1
                S = SrcB.GetPixel(x, y)
                If S.ToArgb <> RGB.ToArgb Then DestB.SetPixel(x, y, S)
            Next y
        Next x
        SrcB.Dispose()
        DestPic.Image = DestB
    End Sub

    Public Sub SetControllSize(ByVal cControll As Control, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal nTop As Integer, ByVal nLeft As Integer)
        With cControll
            .Width = nWidth
            .Height = nHeight
            .Top = nTop
            .Left = nLeft
        End With
    End Sub

    Public Function RndEx(ByVal LowerBound As Integer, ByVal UpperBound As Integer) As Integer
        ' Rnd gives [0,1), so with bounds 1 and 6 the product spans [1,7) and Int yields 1 to 6,
        ' both bounds inclusive.
        RndEx = Int((UpperBound - LowerBound + 1) * Rnd() + LowerBound)
    End Function

    Public Function GetExt(ByVal filepath As String) As String
        Dim i As Integer
        ' Splits at the last dot: "a.b.txt" gives "txt". With no dot, or one only in a folder's
        ' name, i is 0 and the whole name comes back lowercased.
        i = InStrRev(filepath, ".")
        If i < InStrRev(filepath, IO.Path.DirectorySeparatorChar) Then i = 0
        GetExt = StrConv(Right(filepath, Len(filepath) - i), VbStrConv.Lowercase)
    End Function

    Public Function RemoveExt(ByVal Filename As String) As String
        Dim i As Integer
        If Filename = "" Then
            RemoveExt = ""
        Else
            ' Also cuts at the last dot: "a.b.txt" gives "a.b". A dot in a folder's name is not cut.
            i = InStrRev(Filename, ".")
            If i < InStrRev(Filename, IO.Path.DirectorySeparatorChar) Then i = 0
            If i = 0 Then
                RemoveExt = Filename
            Else
                RemoveExt = Left(Filename, i - 1)
            End If
        End If
    End Function

    Public Function GetDir(ByVal Filename As String) As String
        Dim i As Integer, j As Integer
        j = 0
        ' Leaves j at the last directory separator ("\" on Windows, "/" under Mono on Linux):
        ' "C:\a\b.exe" gives "C:\a", with no trailing separator. Filename must contain one, or Left
        ' gets -1 and throws.
        Do
            j = i
            i = InStr(j + 1, Filename, IO.Path.DirectorySeparatorChar)
        Loop While i <> 0
        GetDir = Left(Filename, j - 1)
    End Function

    Public Function RemoveDir(ByVal Filename As String) As String
        ' Keeps what follows GetDir's result and its separator: "C:\a\b.exe" has length 10 and
        ' GetDir gives "C:\a" of length 4, so the rightmost 10-4-1=5 characters, "b.exe", remain.
        RemoveDir = Right(Filename, Len(Filename) - Len(GetDir(Filename)) - 1)
    End Function

    Public Function GetFileExistence(ByVal FullPath As String) As Boolean
        Dim i As Integer
        GetFileExistence = False
        i = 0
        Do
            ' Tries every attribute mask from 0 to 31 except those with Volume, so hidden, system
            ' and folder matches also count as existing.
            If (i And FileAttribute.Volume) <> FileAttribute.Volume AndAlso Dir(FullPath, i) <> "" Then
                GetFileExistence = True
            End If
            i = i + 1
        Loop While i <= 31
    End Function

    Public Function LoadTextAll(ByVal Filename As String) As String
        Dim fn As Integer
        fn = FreeFile()
    End Function

    Public Function AllReplace(ByVal strTarget As String, ByVal strSearch As String, ByVal strReplace As String) As String
        Dim i As Integer
        Dim strWork As String = strTarget
        ' The first search runs on strTarget, which still equals strWork at this point.
        i = InStr(1, strTarget, strSearch)
        Do While i <> 0
            ' Rebuilds the string around the match: for "a-b-c" with "-" replaced by "+", i is 2,
            ' and the right 5-2-0=3 characters give "a+b-c".
            strWork = Left(strWork, i - 1) & strReplace & Right(strWork, Len(strWork) - i - (Len(strSearch) - 1))
            ' The next search starts past the inserted text, so a replacement containing strSearch
            ' is not matched again; the example then finds position 4 and ends as "a+b+c".
            i = InStr(i + Len(strReplace), strWork, strSearch)
            ' Pumps window messages on every replacement, so other event handlers can run partway
            ' through the loop.
            System.Windows.Forms.Application.DoEvents()
        Loop
        AllReplace = strWork
    End Function

    Public Sub DrawGauge(ByVal PicBox As PictureBox, ByVal curNum As Integer, ByVal maxNum As Integer)
        Dim W As Integer, H As Integer
        W = PicBox.Width
        H = PicBox.Height
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Public Function [CUShort](ByVal n As Integer) As Short
        ' Reinterprets 0 to 65535 as a signed 16-bit value, so 40000 gives -25536 and 65535 gives
        ' -1. Inputs above 98303 or below -32768 fall outside Short's range and throw an overflow.
        If n > 32767 Then
            [CUShort] = n - 65536
        Else
            [CUShort] = n
        End If
    End Function
    Public Function TrimNull(ByRef strSrc As String) As String
        Dim i As Integer
        ' Cuts at the first null character, so "abc" & vbNullChar & "xyz" gives "abc"; strSrc is
        ' ByRef but left unchanged.
        i = InStr(strSrc, vbNullChar)
        If i Then
            TrimNull = Left$(strSrc, i - 1)
        Else
            TrimNull = strSrc
        End If
    End Function
    Public Function GetAppPath() As String
        ' Returns the running assembly's folder without a trailing separator, which is why callers
        ' append "\config.bin" and similar names themselves.
        Return GetDir(System.Reflection.Assembly.GetExecutingAssembly.Location)
    End Function
End Module
