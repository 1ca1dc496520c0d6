''' <summary>Ways for the tests to act as a user would and to hear what the stand-in would play.</summary>
Module Helpers
    ''' <summary>Raises a control's event through its protected On method, so the form's handlers run.</summary>
    Sub Raise(ByVal target As Control, ByVal onMethod As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(onMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {e})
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
End Module
