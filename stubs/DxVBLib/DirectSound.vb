' Stand-in for DirectX 7 for Visual Basic's DirectSound, which is a Windows COM library and cannot
' be had here, and for a sound device, which there is none of. It holds only the members that
' SoftTheremin calls. Wave files are read for real; each call that changes what would be heard
' writes one line to standard output instead of sounding.

Public Enum CONST_DSBPLAYFLAGS
    DSBPLAY_LOOPING = 1
End Enum

Public Structure DSBUFFERDESC
    Dim lFlags As Integer
End Structure

Public Structure WAVEFORMATEX
    Dim nFormatTag As Short
    Dim nChannels As Short
    Dim lSamplesPerSec As Integer
    Dim lAvgBytesPerSec As Integer
    Dim nBlockAlign As Short
    Dim nBitsPerSample As Short
End Structure

Public Class DirectX7Class
    Public Function DirectSoundCreate(ByVal guid As String) As DirectSound
        Return New DirectSound()
    End Function
End Class

Public Class DirectSound
    Public Sub SetCooperativeLevel(ByVal hwnd As Integer, ByVal level As Integer)
    End Sub

    ''' <summary>
    ''' Reads a RIFF WAVE file's format into format. Throws when the file is missing, or is not a
    ''' PCM wave with a data chunk.
    ''' </summary>
    Public Function CreateSoundBufferFromFile(ByVal fileName As String, ByRef bufferDesc As DSBUFFERDESC, ByRef format As WAVEFORMATEX) As DirectSoundBuffer
        Dim wfe As WAVEFORMATEX
        Dim dataLength As Integer = -1
        Using r As New IO.BinaryReader(IO.File.OpenRead(fileName))
            If ReadTag(r) <> "RIFF" Then Throw New IO.InvalidDataException(fileName & " is not a RIFF file.")
            r.ReadInt32()
            If ReadTag(r) <> "WAVE" Then Throw New IO.InvalidDataException(fileName & " is not a wave file.")
            Do While r.BaseStream.Position + 8 <= r.BaseStream.Length
                Dim chunk As String = ReadTag(r)
                Dim size As Integer = r.ReadInt32()
                ' Chunks are padded to an even length.
                Dim nextChunk As Long = r.BaseStream.Position + size + (size And 1)
                If chunk = "fmt " Then
                    wfe.nFormatTag = r.ReadInt16()
                    wfe.nChannels = r.ReadInt16()
                    wfe.lSamplesPerSec = r.ReadInt32()
                    wfe.lAvgBytesPerSec = r.ReadInt32()
                    wfe.nBlockAlign = r.ReadInt16()
                    wfe.nBitsPerSample = r.ReadInt16()
                ElseIf chunk = "data" Then
                    dataLength = size
                End If
                r.BaseStream.Position = nextChunk
            Loop
        End Using
        ' Format tag 1 is PCM.
        If wfe.nFormatTag <> 1 OrElse dataLength < 0 Then Throw New IO.InvalidDataException(fileName & " is not a PCM wave.")
        format = wfe
        Return New DirectSoundBuffer(String.Format("{0} ({1} bytes, {2} Hz, {3}-bit, {4} channel(s))", IO.Path.GetFileName(fileName), dataLength, wfe.lSamplesPerSec, wfe.nBitsPerSample, wfe.nChannels))
    End Function

    Private Function ReadTag(ByVal r As IO.BinaryReader) As String
        Return Text.Encoding.ASCII.GetString(r.ReadBytes(4))
    End Function
End Class

Public Class DirectSoundBuffer
    ' DSBSTATUS_PLAYING and DSBSTATUS_LOOPING.
    Private Const PLAYING As Integer = 1
    Private Const LOOPING As Integer = 4
    Private ReadOnly mWave As String
    Private mStatus As Integer

    Friend Sub New(ByVal wave As String)
        mWave = wave
    End Sub

    Public Sub Play(ByVal flags As CONST_DSBPLAYFLAGS)
        If (flags And CONST_DSBPLAYFLAGS.DSBPLAY_LOOPING) <> 0 Then
            mStatus = PLAYING Or LOOPING
            Console.WriteLine("DirectSound: play " & mWave & ", looping")
        Else
            mStatus = PLAYING
            Console.WriteLine("DirectSound: play " & mWave & ", once")
        End If
    End Sub

    Public Sub [Stop]()
        mStatus = 0
        Console.WriteLine("DirectSound: stop")
    End Sub

    ''' <summary>The playback rate in samples per second.</summary>
    Public Sub SetFrequency(ByVal frequency As Integer)
        Console.WriteLine("DirectSound: frequency " & frequency & " Hz")
    End Sub

    ''' <summary>The attenuation in hundredths of a decibel: 0 is full, -10000 silent.</summary>
    Public Sub SetVolume(ByVal volume As Integer)
        Console.WriteLine("DirectSound: volume " & volume)
    End Sub

    Public Function GetStatus() As Integer
        Return mStatus
    End Function
End Class
