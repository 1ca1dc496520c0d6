''' <summary>
''' Drives the whole program through RunMain, which runs one queued step per timer tick on its
''' message loop. Each test answers the usage box shown at every start, acts on the window as a user
''' would, and checks one of three things: the lines DirectSound writes to the console, the window's
''' state, or the settings the program keeps. Choosing a menu opens a modal file dialog, so that
''' step returns only after a later step presses Accept, and any message box it raises must be
''' answered by the step after that. Deleting or writing config.bin before a start picks whether the
''' program starts from its defaults or from saved paths.
''' </summary>
Public Class WindowTests
    ''' <summary>
    ''' Captions of the message box shown at each start and of the one shown when a chosen file
    ''' cannot be loaded.
    ''' </summary>
    Const Usage As String = "使い方"
    Const Failure As String = "ソフトテルミン"

    <Fact>
    Public Sub MouseMovesOnThePadSetPitchAndVolume()
        ' Without config.bin the program starts from its default files, so the result does not
        ' hang on paths another test saved.
        IO.File.Delete(ConfigPath)
        Dim heard As String = ""
        RunMain(Sub() Answer(Usage),
                Sub()
                    ' With a 192 by 144 pad, the point 96, 72 is its centre, where the program is
                    ' expected to give 50050 Hz and a volume of -1500.
                    Window().ClientSize = New Size(192, 144)
                    ' Only the lines written during this one move are captured, not those from the
                    ' start.
                    heard = Listen(Sub() Raise(Window().picPad, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 96, 72, 0)))
                End Sub)
        Assert.Contains("DirectSound: frequency 50050 Hz", heard)
        Assert.Contains("DirectSound: volume -1500", heard)
    End Sub

    <Fact>
    Public Sub FirstStartSavesTheDefaultsTakesThePictureSizeAndStartsSilent()
        IO.File.Delete(ConfigPath)
        Dim size As Size
        ' The whole run is captured so that the start's own output can be checked; the size is
        ' read inside a step while the window still shows.
        Dim heard As String = Listen(Sub() RunMain(Sub() Answer(Usage), Sub() size = Window().Size))
        Assert.Equal(GetAppPath() & "\sine.wav", Saved().strWavePath)
        Assert.Equal(GetAppPath() & "\back.bmp", Saved().strBackPath)
        Assert.Equal(GetAppPath() & "\hand.cur", Saved().strCursorPath)
        ' The window is expected to take the size of the default picture.
        Assert.Equal(New Size(192, 144), size)
        ' Volume is set to silent before the first play, so the start makes no sound until the
        ' pointer moves on the pad.
        Assert.StartsWith("DirectSound: volume -10000" & Environment.NewLine & "DirectSound: play sine.wav", heard)
    End Sub

    <Fact>
    Public Sub LaterStartReadsTheSavedPathsAndReplacesAGoneOneAlone()
        Dim settings As CONFIG
        settings.strWavePath = Scratch("saved.wav")
        ' This file is never created, so only the picture path is missing at the start.
        settings.strBackPath = Scratch("gone.bmp")
        settings.strCursorPath = Scratch("saved.cur")
        IO.File.Copy(Shipped("sine.wav"), settings.strWavePath)
        IO.File.Copy(Shipped("hand.cur"), settings.strCursorPath)
        Save(settings)
        Dim heard As String = Listen(Sub() RunMain(Sub() Answer(Usage)))
        ' The kept wave and cursor paths stay as saved, while the missing picture path alone falls
        ' back to the default beside the program.
        Assert.Equal(settings.strWavePath, cf.strWavePath)
        Assert.Equal(GetAppPath() & "\back.bmp", cf.strBackPath)
        Assert.Equal(settings.strCursorPath, cf.strCursorPath)
        Assert.Contains("DirectSound: play saved.wav", heard)
    End Sub

    <Fact>
    Public Sub LeftClickTurnsTheSoundOffAndOnAndRightClickOpensTheMenu()
        Dim popped As Boolean
        RunMain(Sub() Answer(Usage),
                Sub()
                    ' The sound is on after a start, so the first left click stops it and the
                    ' title shows the muted state.
                    Assert.Equal("DirectSound: stop", Listen(Sub() Click(MouseButtons.Left)).Trim())
                    Assert.Equal("ソフトテルミン - 消音中", Window().Text)
                    Assert.StartsWith("DirectSound: play", Listen(Sub() Click(MouseButtons.Left)))
                    Assert.Equal("ソフトテルミン - 発音中", Window().Text)
                    ' The menu holds the click until it closes, which Mono's ContextMenu.Hide does.
                    AddHandler Window().ContextMenu1.Popup,
                        Sub()
                            popped = True
                            Window().BeginInvoke(New MethodInvoker(
                                Sub() GetType(ContextMenu).GetMethod("Hide", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Window().ContextMenu1, Nothing)))
                        End Sub
                    ' An empty capture shows the right click opens the menu without touching the
                    ' sound.
                    Assert.Equal("", Listen(Sub() Click(MouseButtons.Right)))
                End Sub)
        Assert.True(popped)
    End Sub

    <Fact>
    Public Sub LeavingThePadStopsAndEnteringResumesOnlyIfTheSoundIsOn()
        RunMain(Sub() Answer(Usage),
                Sub()
                    ' Leaving the pad stops the sound and entering plays it again, but only while
                    ' it is on: once a left click has muted it, entering plays nothing.
                    Assert.Equal("DirectSound: stop", Listen(Sub() Pass("OnMouseLeave")).Trim())
                    Assert.StartsWith("DirectSound: play", Listen(Sub() Pass("OnMouseEnter")))
                    Click(MouseButtons.Left)
                    Pass("OnMouseLeave")
                    Assert.DoesNotContain("play", Listen(Sub() Pass("OnMouseEnter")))
                    Assert.Equal("ソフトテルミン - 消音中", Window().Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub ThePadFillsTheResizedWindow()
        RunMain(Sub() Answer(Usage),
                Sub()
                    Window().ClientSize = New Size(400, 300)
                    ' The pad is expected to follow the window's client area.
                    Assert.Equal(New Size(400, 300), Window().picPad.Size)
                End Sub)
    End Sub

    <Fact>
    Public Sub AChosenWaveIsKeptAndReloadedAfterAFileThatIsNotAWave()
        Dim wave As String = Scratch("chosen.wav")
        Dim notes As String = Scratch("notes.wav")
        IO.File.Copy(Shipped("sine.wav"), wave)
        IO.File.WriteAllText(notes, "not a wave")
        Dim heard As String = ""
        RunMain(Sub() Answer(Usage),
                Sub() Choose(Window().mnuChangeWave, wave), AddressOf Accept,
                Sub()
                    Assert.Equal(wave, cf.strWavePath)
                    ' Choose does not return until the dialog is accepted and the failure box
                    ' answered in later steps, so this capture spans both and shows the kept wave
                    ' reloaded after a stop.
                    heard = Listen(Sub() Choose(Window().mnuChangeWave, notes))
                End Sub, AddressOf Accept, Sub() Answer(Failure))
        Assert.Equal(wave, cf.strWavePath)
        Assert.StartsWith("DirectSound: stop" & Environment.NewLine & "DirectSound: play chosen.wav", heard)
    End Sub

    <Fact>
    Public Sub AChosenPictureSizesTheWindowAndAGifOrUnreadableFileIsRefused()
        Dim picture As String = Scratch("chosen.bmp")
        Dim gif As String = Scratch("chosen.gif")
        Dim notes As String = Scratch("notes.bmp")
        Using b As New Bitmap(120, 90)
            b.Save(picture, Imaging.ImageFormat.Bmp)
        End Using
        ' Same bitmap bytes as the accepted picture but a .gif name; it is expected to raise a box
        ' captioned エラー, unlike the unreadable file.
        IO.File.Copy(picture, gif)
        IO.File.WriteAllText(notes, "not a picture")
        Dim replaced As Image = Nothing
        RunMain(Sub() Answer(Usage),
                Sub()
                    replaced = Window().picPad.Image
                    Choose(Window().mnuChangeBack, picture)
                End Sub, AddressOf Accept,
                Sub()
                    Assert.Equal(New Size(120, 90), Window().Size)
                    Choose(Window().mnuChangeBack, gif)
                End Sub, AddressOf Accept, Sub() Answer("エラー"),
                Sub() Choose(Window().mnuChangeBack, notes), AddressOf Accept, Sub() Answer(Failure))
        Assert.Equal(picture, cf.strBackPath)
        Assert.Equal(New Size(120, 90), Window().picPad.Image.Size)
        ' Loading a new picture disposes the one it replaces, and reading Width of a disposed
        ' Image throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() replaced.Width)
    End Sub

    <Fact>
    Public Sub AChosenCursorIsThePadsAndReloadedAfterAFileThatIsNotACursor()
        Dim cursor As String = Scratch("chosen.cur")
        Dim notes As String = Scratch("notes.cur")
        IO.File.Copy(Shipped("hand.cur"), cursor)
        IO.File.WriteAllText(notes, "not a cursor")
        Dim shown As Cursor = Nothing
        RunMain(Sub() Answer(Usage),
                Sub()
                    shown = Window().picPad.Cursor
                    Choose(Window().mnuChangeCursor, cursor)
                End Sub, AddressOf Accept,
                Sub()
                    ' Each load makes a new Cursor object, so a failed load that reloads the kept
                    ' file is also seen as a change.
                    Assert.NotSame(shown, Window().picPad.Cursor)
                    shown = Window().picPad.Cursor
                    Choose(Window().mnuChangeCursor, notes)
                End Sub, AddressOf Accept, Sub() Answer(Failure))
        Assert.Equal(cursor, cf.strCursorPath)
        Assert.NotSame(shown, Window().picPad.Cursor)
    End Sub

    <Fact>
    Public Sub QuittingFromTheMenuEndsTheLoopAndSavesTheChosenPaths()
        Dim wave As String = Scratch("chosen.wav")
        IO.File.Copy(Shipped("sine.wav"), wave)
        IO.File.Delete(ConfigPath)
        RunMain(Sub() Answer(Usage),
                Sub() Choose(Window().mnuChangeWave, wave), AddressOf Accept,
                Sub()
                    Window().mnuEnd.PerformClick()
                    ' The menu clears Running, which ends Main's loop once this step returns.
                    Assert.False(Running)
                End Sub)
        Dim settings As CONFIG = Saved()
        Assert.Equal(wave, settings.strWavePath)
        ' Each path is saved behind its 2-byte length; the longer defaults leave no tail.
        Assert.Equal(6L + Len(settings.strWavePath & settings.strBackPath & settings.strCursorPath), FileLen(ConfigPath))
    End Sub
End Class
