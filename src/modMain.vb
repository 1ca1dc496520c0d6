''' <summary>
''' Loads three resource paths from a binary config file beside the program, writing defaults there
''' when it is missing. It then loads a background image, a looping wave sound and a cursor into the
''' single shared form, shows it, and pumps messages until Running turns False. LoadWave must run
''' before dsBuffer is used. The sound starts looping at DirectSound's minimum volume of -10000, so
''' it plays silently until its volume is raised.
''' </summary>
Module modMain

    Public Running As Boolean = True
    Private frmMain As New Form1
    Public dsBuffer As DxVBLib.DirectSoundBuffer

    Public cf As CONFIG
    Public Structure CONFIG
        Dim strWavePath As String
        Dim strBackPath As String
        Dim strCursorPath As String
    End Structure

    Sub Main()
        Dim sfn As Integer
        ' Defaults are written only when config.bin is missing, but the file is read back in
        ' either case, so cf is always loaded by the same FileGet.
        If Not GetFileExistence(GetAppPath() & "\config.bin") Then
            cf.strWavePath = GetAppPath() & "\sine.wav"
            cf.strBackPath = GetAppPath() & "\back.bmp"
            cf.strCursorPath = GetAppPath() & "\hand.cur"
            sfn = FreeFile()
            FileOpen(sfn, GetAppPath() & "\config.bin", OpenMode.Binary)
            FilePut(sfn, cf, 1)
            FileClose(sfn)
        End If
        sfn = FreeFile()
        FileOpen(sfn, GetAppPath() & "\config.bin", OpenMode.Binary)
        FileGet(sfn, cf, 1)
        FileClose(sfn)
        ' Each path falls back to its default on its own, so a config naming one deleted file
        ' still loads the other two.
        If Not GetFileExistence(cf.strWavePath) Then cf.strWavePath = GetAppPath() & "\sine.wav"
        If Not GetFileExistence(cf.strBackPath) Then cf.strBackPath = GetAppPath() & "\back.bmp"
        If Not GetFileExistence(cf.strCursorPath) Then cf.strCursorPath = GetAppPath() & "\hand.cur"
        LoadBack(cf.strBackPath)
        LoadWave(cf.strWavePath)
        LoadCursor(cf.strCursorPath)

        frmMain.Show()
        MsgBox("ウィンドウを左クリックでON/OFF。" & vbCr & "右クリックでメニュー表示。" & vbCr & "ウィンドウのサイズも変更可能です。", MsgBoxStyle.Information, "使い方")
        dsBuffer.SetVolume(-10000&)
        dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        Application.DoEvents()

        ' Busy-waits on DoEvents, and nothing in this module clears Running, so the loop ends only
        ' when other code sets it False.
        Do While Running = True
            Application.DoEvents()
        Loop
    End Sub

    Sub LoadWave(ByVal WaveFilePath As String)
        Dim DS As New DxVBLib.DirectX7Class
        Dim dssound As DxVBLib.DirectSound
        dssound = DS.DirectSoundCreate("")
        Dim dsbd As DxVBLib.DSBUFFERDESC
        Dim wfe As DxVBLib.WAVEFORMATEX
        dssound.SetCooperativeLevel(frmMain.Handle.ToInt32, 1)
        dsbd.lFlags = &HA2
        dsBuffer = dssound.CreateSoundBufferFromFile(WaveFilePath, dsbd, wfe)
    End Sub

    Sub LoadCursor(ByVal CursorFilePath As String)
        Dim hand As Cursor
        hand = New Cursor(CursorFilePath)
        frmMain.picPad.Cursor = hand
    End Sub

    Sub LoadBack(ByVal BackFilePath As String)
        Dim LoadPic As Image
        ' Reading the bytes into a MemoryStream leaves the file unlocked once loading ends, unlike
        ' Image.FromFile.
        LoadPic = Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(BackFilePath)))
        If Not frmMain.picPad.Image Is Nothing Then frmMain.picPad.Image.Dispose()
        frmMain.picPad.Image = LoadPic
        System.Windows.Forms.Application.DoEvents()
        With frmMain
            .Width = LoadPic.Width
            .Height = LoadPic.Height
        End With

    End Sub
End Module
