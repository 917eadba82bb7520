' Opens LoginForm1 as the program does and reads its fields through the form's public surface.
Module Window

    Function Open(Optional ByVal tillAddress As String = "127.0.0.1") As DralaBex.LoginForm1
        Dim form As New DralaBex.LoginForm1()
        ' LoginForm1.New takes the till address from the command line, which here is the test host's.
        Field(form, "EPOS_IP").Text = tillAddress
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Function Field(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls(name)
    End Function

    Function Box(ByVal form As Form, ByVal name As String) As CheckBox
        Return CType(form.Controls(name), CheckBox)
    End Function

    Sub Click(ByVal form As Form, ByVal name As String)
        CType(form.Controls(name), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ' Pumps the window's messages until the condition holds or the seconds run out.
    Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function
End Module
