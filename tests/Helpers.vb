<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Ways for the tests to start the program, act on it as a user would and hear what the
''' DirectSound stand-in would play.</summary>
Module Helpers
    Private ReadOnly MainForm As Reflection.FieldInfo = GetType(Form1).Assembly.GetType("SoftTheremin_net_.modMain").GetField("frmMain", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    Public ReadOnly ConfigPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "config.bin")

    ''' <summary>The program's window.</summary>
    Function Window() As Form1
        Return CType(MainForm.GetValue(Nothing), Form1)
    End Function

    ''' <summary>
    ''' Starts modMain.Main as a new start of the program would, with a new window, and takes the
    ''' steps one a tick of a Timer on its message loop, once the window shows: a step runs when none
    ''' is running, or when a modal dialog waits for an answer. Once the steps are done, or one
    ''' fails, the dialogs that show are closed and Main's loop is ended.
    ''' </summary>
    Sub RunMain(ByVal ParamArray steps() As Action)
        MainForm.SetValue(Nothing, New Form1())
        Running = True
        Dim pending As New Queue(Of Action)(steps)
        Dim busy As Integer
        Dim posted As Boolean
        Dim failure As Exception = Nothing
        ' Mono's file dialog makes thumbnails of pictures on a thread that waits on this one, and
        ' hangs when it is closed before they are made: a tick leaves it the time.
        Dim ticker As New Timer() With {.Interval = 250}
        AddHandler ticker.Tick,
            Sub()
                If posted OrElse Not Window().Visible Then Exit Sub
                If failure Is Nothing AndAlso pending.Count > 0 Then
                    If busy > 0 AndAlso Dialog() Is Nothing Then Exit Sub
                    ' Posted, so that the Timer ticks on while the step waits in a dialog.
                    Dim [step] As Action = pending.Dequeue()
                    posted = True
                    Window().BeginInvoke(New MethodInvoker(
                        Sub()
                            posted = False
                            busy += 1
                            Try
                                [step]()
                            Catch ex As Exception
                                failure = ex
                            End Try
                            busy -= 1
                        End Sub))
                Else
                    If failure Is Nothing AndAlso Dialog() IsNot Nothing Then failure = New InvalidOperationException("No step answers " & Dialog().Text)
                    If Dialog() IsNot Nothing Then Dialog().Close()
                    Running = False
                End If
            End Sub
        ticker.Start()
        Try
            Main()
        Finally
            ticker.Dispose()
        End Try
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Function Dialog() As Form
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
    End Function

    ''' <summary>Closes the message box that shows, which must have this caption.</summary>
    Sub Answer(ByVal caption As String)
        Assert.Equal(caption, Dialog().Text)
        Dialog().Close()
    End Sub

    ''' <summary>Chooses menu, which opens a file dialog that will show path; Accept takes it.</summary>
    Sub Choose(ByVal menu As MenuItem, ByVal path As String)
        Window().cdlOF.FileName = path
        menu.PerformClick()
    End Sub

    Sub Accept()
        CType(Dialog().AcceptButton, Button).PerformClick()
    End Sub

    ''' <summary>Raises a control's event through its protected On method, so the form's handlers run.</summary>
    Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(onMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    Sub Click(ByVal button As MouseButtons)
        Raise(Window().picPad, "OnMouseDown", New MouseEventArgs(button, 1, 10, 10, 0))
    End Sub

    ''' <summary>Raises the pad's MouseEnter or MouseLeave.</summary>
    Sub Pass(ByVal onMethod As String)
        Raise(Window().picPad, onMethod, EventArgs.Empty)
    End Sub

    ''' <summary>What the DirectSound stand-in writes while action runs.</summary>
    Function Listen(ByVal action As Action) As String
        Dim heard As New IO.StringWriter()
        Dim out As IO.TextWriter = Console.Out
        Console.SetOut(heard)
        Try
            action()
        Finally
            Console.SetOut(out)
        End Try
        Return heard.ToString()
    End Function

    ''' <summary>Writes config.bin as the program saves it.</summary>
    Sub Save(ByVal settings As CONFIG)
        Dim n As Integer = FreeFile()
        FileOpen(n, ConfigPath, OpenMode.Binary)
        FilePut(n, settings, 1)
        FileClose(n)
    End Sub

    ''' <summary>Reads config.bin as the program does.</summary>
    Function Saved() As CONFIG
        Dim settings As CONFIG
        Dim n As Integer = FreeFile()
        FileOpen(n, ConfigPath, OpenMode.Binary)
        FileGet(n, settings, 1)
        FileClose(n)
        Return settings
    End Function

    ''' <summary>A path of a test's own, in a new temporary folder.</summary>
    Function Scratch(ByVal name As String) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(folder)
        Return IO.Path.Combine(folder, name)
    End Function

    ''' <summary>A default file beside the program.</summary>
    Function Shipped(ByVal name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
    End Function
End Module
