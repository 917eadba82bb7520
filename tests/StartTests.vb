' Opens the configuration window at the loopback address with no till answering, and checks that
' it starts offline with no licence shown and a logo.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    <Fact>
    Public Sub WindowOpensOfflineWhenNoTillAnswers()
        Dim form = Window.Open()
        Try
            Assert.Equal("ATM POS Configuration", form.Text)
            Assert.Equal("EPOS OFFLINE", Field(form, "ConnStatus").Text)
            Assert.Equal("", Field(form, "ICR_Licence").Text)
            Assert.NotNull(CType(Field(form, "LogoPictureBox"), PictureBox).Image)
        Finally
            ' Runs even when an assertion fails, so no window is left open.
            form.Close()
        End Try
    End Sub
End Class
