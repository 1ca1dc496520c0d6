<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class PlayTests
    <Fact>
    Public Sub MouseMovesOnThePadSetPitchAndVolume()
        Dim f As New Form1()
        f.Show()
        f.ClientSize = New Size(192, 144)
        LoadWave(Shipped("sine.wav"))
        Dim heard As String = Listen(Sub() Raise(f.picPad, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 96, 72, 0)))
        Assert.Contains("DirectSound: frequency 50050 Hz", heard)
        Assert.Contains("DirectSound: volume -1500", heard)
    End Sub
End Class
