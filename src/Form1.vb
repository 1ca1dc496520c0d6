' Turns the picture box into a play surface, where horizontal mouse position sets the sound
' buffer's frequency and vertical position sets its volume. Entering, leaving and left-clicking
' the pad start or stop looped playback. The Playing flag keeps the user's on/off choice, so
' leaving and re-entering the pad does not lose it. Context-menu items swap the wave, background
' and cursor, record each successful path in cf, and cf is written to config.bin when the form is
' disposed.
Option Strict On
Imports System.Drawing.Image
Imports System.Drawing.Bitmap
Imports System.Drawing
Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Pitch holds the frequency bounds and Volume holds the attenuation bounds, and both are
    ''' filled in Form1_Load.
    ''' </summary>
    Private Structure RANGE
        Dim nMin As Long
        Dim nMax As Long
    End Structure
    Dim Pitch As RANGE
    Dim Volume As RANGE
    Dim Playing As Boolean = True

    Private Sub picPad_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPad.MouseEnter
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
            Me.Text = "ソフトテルミン - 発音中"
        Else
            dsBuffer.Stop()
            Me.Text = "ソフトテルミン - 消音中"
        End If
    End Sub

    Private Sub picPad_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPad.MouseLeave
        ' Playing is left unchanged here, so MouseEnter resumes the sound on re-entry only if it
        ' was switched on.
        dsBuffer.Stop()
        Me.Text = "ソフトテルミン - 消音中"
    End Sub

    Private Sub picPad_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPad.MouseMove
        ' Points outside the pad are ignored, which keeps the ratios used below between 0 and 1.
        If e.X > picPad.Width Then Exit Sub
        If e.X < 0 Then Exit Sub
        If e.Y > picPad.Height Then Exit Sub
        If e.Y < 0 Then Exit Sub
        ' Linear map from X: at half the width the frequency is 0.5 × (100000 − 100) + 100 =
        ' 50050.
        dsBuffer.SetFrequency(CInt((e.X / picPad.Width) * (Pitch.nMax - Pitch.nMin) + Pitch.nMin))
        ' The top edge gives 0 (no attenuation) and the bottom edge gives Volume.nMin, so a
        ' quarter of the way down gives 0.25 × −3000 = −750.
        dsBuffer.SetVolume(CInt(e.Y / picPad.Height * Volume.nMin))
    End Sub

    Private Sub picPad_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPad.MouseDown
        Dim p As Point
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A status of zero means the buffer is not playing, so a left click toggles playback
            ' and records that choice in Playing.
            If dsBuffer.GetStatus = 0 Then
                dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
                Playing = True
                Me.Text = "ソフトテルミン - 発音中"
            Else
                dsBuffer.Stop()
                Playing = False
                Me.Text = "ソフトテルミン - 消音中"
            End If
        Else
            p.X = e.X
            p.Y = e.Y
            ContextMenu1.Show(picPad, p)
        End If
    End Sub

    Private Sub mnuChangeWave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangeWave.Click
        dsBuffer.Stop()

        cdlOF.Filter = "WAVEファイル(*.wav)|*.wav|すべてのファイル(*.*)|*.*"

        If cdlOF.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ' The handler is armed only after a file is chosen, and cf.strWavePath is updated only
            ' after LoadWave succeeds, so on failure it still holds the last good file for EH to
            ' reload.
            On Error GoTo EH
            LoadWave(cdlOF.FileName)
            cf.strWavePath = cdlOF.FileName
        End If
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If

        Exit Sub
EH:     MsgBox("ファイルの読み込みに失敗しました。", MsgBoxStyle.Exclamation, "ソフトテルミン")
        LoadWave(cf.strWavePath)
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If
    End Sub

    Private Sub mnuChangeBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangeBack.Click
        dsBuffer.Stop()

        cdlOF.Filter = "画像ファイル|*.bmp;*.jpg;*.jpeg|すべてのファイル(*.*)|*.*"

        If cdlOF.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            ' The last three characters of the name, lower-cased, decide whether the file is
            ' rejected as GIF before any load is tried.
            If StrConv(Microsoft.VisualBasic.Right(cdlOF.FileName, 3), VbStrConv.Lowercase) = "gif" Then
                MsgBox("GIFファイルは読み込めません", MsgBoxStyle.Exclamation, "エラー")
            Else
                On Error GoTo EH
                ' As with the wave, the stored path changes only after LoadBack returns, so EH can
                ' restore the previous background.
                LoadBack(cdlOF.FileName)
                cf.strBackPath = cdlOF.FileName
            End If
        End If
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If

        Exit Sub
EH:     MsgBox("ファイルの読み込みに失敗しました。", MsgBoxStyle.Exclamation, "ソフトテルミン")
        LoadBack(cf.strBackPath)
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If
    End Sub

    Private Sub mnuChangeCursor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangeCursor.Click
        dsBuffer.Stop()

        cdlOF.Filter = "カーソルファイル(*.cur)|*.cur|すべてのファイル(*.*)|*.*"

        If cdlOF.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            On Error GoTo EH
            LoadCursor(cdlOF.FileName)
            cf.strCursorPath = cdlOF.FileName
        End If
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If

        Exit Sub
EH:     MsgBox("ファイルの読み込みに失敗しました。", MsgBoxStyle.Exclamation, "ソフトテルミン")
        LoadCursor(cf.strCursorPath)
        If Playing = True Then
            dsBuffer.Play(DxVBLib.CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING)
        End If
    End Sub

    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Dim ConfigNo As Integer

        dsBuffer.Stop()

        ' The old file is deleted first because a Binary open does not truncate, so leftover bytes
        ' from a longer earlier write would otherwise remain.
        If GetFileExistence(GetAppPath() & "\config.bin") = True Then
            Kill(GetAppPath() & "\config.bin")
        End If

        ConfigNo = FreeFile()
        FileOpen(ConfigNo, GetAppPath() & "\config.bin", OpenMode.Binary)
        FilePut(ConfigNo, cf, 1)
        FileClose(ConfigNo)
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The pad fills the client area, so the mouse mapping spans the whole window.
        picPad.Width = Me.ClientSize.Width
        picPad.Height = Me.ClientSize.Height
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Pitch.nMin = 100
        Pitch.nMax = 100000
        Volume.nMin = -3000
        Volume.nMax = 0
    End Sub

    Private Sub mnuEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnd.Click
        Me.Close()
    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Running = False
    End Sub
End Class
