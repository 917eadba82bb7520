Public Class MonitorTests

    ' Opens the window on the till stand-in and sets the DVR to a UDP port of this test,
    ' behind the licence check through the form's own public calls.
    Private Function OpenBehindLicence(ByVal dvr As UdpClient) As DralaBex.LoginForm1
        Dim form = Window.Open()
        form.MessageReceived(22, "VALID LICENCE")
        form.MessageReceived(3, "127.0.0.1")
        ' The client was bound to port 0, so the real port is read back from its local endpoint.
        form.MessageReceived(4, CType(dvr.Client.LocalEndPoint, IPEndPoint).Port.ToString())
        ' TILL1 becomes the prefix that every datagram below starts with.
        form.MessageReceived(15, "TILL1")
        Return form
    End Function

    ' Pumps the window's messages until the DVR has received that many datagrams.
    Private Function Received(ByVal dvr As UdpClient, ByVal count As Integer) As List(Of String)
        Dim datagrams As New List(Of String)
        Dim from As New IPEndPoint(IPAddress.Any, 0)
        WaitFor(Function()
                    ' Receive blocks when nothing waits, so Available guards each call; each pump
                    ' drains every datagram already queued.
                    While dvr.Available > 0
                        datagrams.Add(Text.Encoding.ASCII.GetString(dvr.Receive(from)))
                    End While
                    Return datagrams.Count >= count
                End Function)
        Return datagrams
    End Function

    ' The line each datagram adds: the last of its four 20-character lines that is not blank.
    Private Function NewestLines(ByVal datagrams As List(Of String)) As List(Of String)
        Dim lines As New List(Of String)
        For Each datagram In datagrams
            ' A datagram is TILL1, four 20-character lines, then CRLF; the second one in the first
            ' test gives "SALE FINALISED      " then "CHECK COUNT       12" then blanks, so its
            ' newest line is the second.
            Dim body = datagram.Substring("TILL1".Length, 80)
            ' The first line is the fallback when the three after it are blank.
            Dim newest = body.Substring(0, 20)
            For i = 20 To 60 Step 20
                If body.Substring(i, 20).Trim() <> "" Then newest = body.Substring(i, 20)
            Next
            lines.Add(newest)
        Next
        Return lines
    End Function

    <Fact>
    Public Sub MonitoringSendsTheJournalToTheDvr()
        Till.ClearSettings()
        Using till As New Till({"SALE FINALISED   12:41:07", "       CHECK PICKUP COUNT:    12"}),
              dvr As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim form = OpenBehindLicence(dvr)
            ' The start handler is called directly, with no sender and no event arguments.
            form.Monitor_START(Nothing, Nothing)
            Assert.True(WaitFor(Function() Field(form, "LiveData").Text.Contains("CHECK PICKUP COUNT")))
            ' LiveData shows the journal lines as they arrive, each one ended by CRLF.
            Assert.Equal("SALE FINALISED   12:41:07" & vbCrLf & "       CHECK PICKUP COUNT:    12" & vbCrLf, Field(form, "LiveData").Text)
            Assert.Equal("&Stop Monitoring", Field(form, "OK").Text)
            ' Each datagram repeats the lines sent so far. The time is dropped from the first
            ' line, and "CHECK PICKUP COUNT:" is shortened to "CHECK COUNT".
            Assert.Equal({"TILL1SALE FINALISED" & Space(66) & vbCrLf,
                          "TILL1SALE FINALISED      CHECK COUNT       12" & Space(40) & vbCrLf}, Received(dvr, 2))

            ' Closing the window while monitoring runs only minimizes it (no window manager here shows that).
            form.Close()
            Assert.False(form.IsDisposed)
            ' OK stops monitoring, after which Cancel really closes and disposes the form.
            Click(form, "OK")
            Assert.Equal("&Start Monitor", Field(form, "OK").Text)
            Click(form, "Cancel")
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub MonitoringReadsALineEndSplitAcrossReadsAndConnectsAgain()
        Till.ClearSettings()
        ' The first line fills a 257-byte read but for its LF, so the next read begins with that LF.
        Dim journal = {"SALE FINALISED" & Space(234) & "12:41:07", "       CHECK PICKUP COUNT:    12"}
        ' The terminal is not in a Using block, because it is replaced partway through; Finally
        ' disposes whichever one is current.
        Dim terminal As New Till(journal)
        Using dvr As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim form = OpenBehindLicence(dvr)
            Try
                form.Monitor_START(Nothing, Nothing)
                Assert.True(WaitFor(Function() Field(form, "OK").Text = "&Stop Monitoring"))
                ' Holding the window holds the reader too, so the next line arrives behind that LF.
                Threading.Thread.Sleep(1000)
                Assert.True(WaitFor(Function() Field(form, "LiveData").Text.Contains("CHECK PICKUP COUNT")))

                ' The till, done with its journal, turns off and on again.
                Threading.Thread.Sleep(500)
                terminal.Dispose()
                terminal = New Till(journal)
                ' A fresh GETJOURNAL within 15 seconds shows the form connected again on its own.
                Assert.True(WaitFor(Function() terminal.Commands.Contains("data.xml?<GETJOURNAL>"), 15))
            Finally
                Click(form, "Cancel")
                terminal.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TillPasswordIsAskedForOrLogsIn()
        Till.ClearSettings()
        Using till As New Till({"SALE FINALISED   12:41:07"}, "secret"),
              dvr As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim form = OpenBehindLicence(dvr)
            form.Monitor_START(Nothing, Nothing)
            Dim box As Form = Nothing
            Assert.True(WaitFor(Function()
                                    box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Password Error on EPOS Terminal")
                                    Return box IsNot Nothing
                                End Function))
            ' Invoke runs Close on the thread that owns the message box.
            box.Invoke(New Action(AddressOf box.Close))
            ' Over two seconds no disconnection is reported, so the refusal shows only as a
            ' password request.
            Assert.False(WaitFor(Function() Field(form, "LiveData").Text.Contains("Till Disconnection"), 2))
            Assert.Equal("ICR Terminal Requires a password." & vbCrLf, Field(form, "LiveData").Text)

            Click(form, "OK")
            form.MessageReceived(2, "secret")
            form.Monitor_START(Nothing, Nothing)
            Assert.True(WaitFor(Function() Field(form, "LiveData").Text.Contains("SALE FINALISED")))
            ' The last two commands show the login went first and the journal request second.
            Assert.Equal({"data.xml?<SETPASSWORD>secret<SETPASSWORD>", "data.xml?<GETJOURNAL>"}, till.Commands.Skip(till.Commands.Count - 2))
            Click(form, "OK")
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SendEventCutsEachLineToTwentyCharacters()
        Till.ClearSettings()
        Dim journal = {"FRIDAY 11 DECEMBER 2026 1234",
                       "LARGE FRIES WITH CHEESE AND BACON  £3.25",
                       "SALE FINALISED   12:41:07",
                       "       CHECK PICKUP COUNT:    12",
                       "       CURRENT CHECK TOTAL  £87.40",
                       "MODE CHANGE, MANAGER MODE ENTERED",
                       "- - - - - - - - - - - - - -",
                       "------------------------------"}
        Using till As New Till(journal),
              dvr As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Dim form = OpenBehindLicence(dvr)
            form.Monitor_START(Nothing, Nothing)
            ' The date line loses its last word, and Chr(255), which ASCII sends as "?", takes its place.
            Assert.Equal({"FRI 11 DEC 2026    ?",
                          "LARGE FRIES WIT?3.25",
                          "SALE FINALISED      ",
                          "CHECK COUNT       12",
                          "CHECK VAL     ?87.40",
                          "MANAGER MODE ENTERED",
                          "- - - - - - - - - --",
                          "--------------------"}, NewestLines(Received(dvr, journal.Length)))
            Click(form, "OK")

            ' Rerunning the same journal with these options and message 5 giving "£" changes three
            ' lines: the item keeps its text without the price, the currency sign becomes a space,
            ' and the dashed line ends differently.
            Box(form, "PriceFavours").Checked = True
            Box(form, "DitchCurrency").Checked = True
            form.MessageReceived(5, "£")
            form.Monitor_START(Nothing, Nothing)
            ' A new list is gathered, so only datagrams from the second run are counted.
            Dim lines = NewestLines(Received(dvr, journal.Length))
            Assert.Equal("LARGE FRIES WITH CHE", lines(1))
            Assert.Equal("CHECK VAL      87.40", lines(4))
            Assert.Equal({"- - - - - - - - - - ", "--------------------"}, lines.Skip(6))
            Click(form, "OK")
            form.Close()
        End Using
    End Sub
End Class
