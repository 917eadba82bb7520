Imports System.Threading
Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
''' <summary>
''' Form that checks the till's licence number against a stored serial. It then reads the till
''' journal over TCP on a worker thread and shows each line. Each line is condensed to a
''' 20-character row, and the recent rows are sent by UDP to the DVR address. Settings are stored
''' per licence number in the current user's registry.
''' </summary>
Public Class LoginForm1
    Private BackgroundProcess As Thread = Nothing
    Private WithEvents backgroundWorker As Thread = Nothing
    ''' <summary>
    ''' Untyped run flag shared by the UI and worker threads. 1 lets the journal loops run,
    ''' Monitor_FINISH sets 2 around the abort, a password error sets 3 and Cancel sets 0. Any value
    ''' other than 1 ends both the read loop in Connect and the reconnect loop in monitoring.
    ''' </summary>
    Private apprunning = 1
    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Int32, ByVal nCmdShow As Int32) As Int32


    ''' <summary>
    ''' Starts the monitoring thread only when the licence label reads VALID LICENCE. Unlike
    ''' OK_Click, it neither rechecks the licence nor looks at the button caption.
    ''' </summary>
    Sub Monitor_START(ByVal sender As Object, ByVal e As EventArgs)
        If ValidLicence.Text = "VALID LICENCE" Then
            BackgroundProcess = New Thread(AddressOf monitoring)
            BackgroundProcess.Start()
        End If
    End Sub

    ''' <summary>
    ''' The button caption doubles as the running state. Any caption other than the start text means
    ''' a monitor thread was started, so that thread is aborted before the caption and apprunning
    ''' return to their idle values.
    ''' </summary>
    Private Function Monitor_FINISH()
        If OK.Text <> "&Start Monitor" Then
            apprunning = 2
            BackgroundProcess.Abort()
        End If
        OK.Text = "&Start Monitor"
        ' Back to 1 so that the loops of the next monitor thread can run.
        apprunning = 1

    End Function

    ''' <summary>
    ''' Delegate through which the UI setters re-enter themselves on the UI thread with one string
    ''' argument.
    ''' </summary>
    Delegate Sub SetCallback(ByVal [text] As String)
    ''' <summary>
    ''' Appends text to LiveData from any thread. Connect calls it from the monitor thread, so the
    ''' Invoke branch runs the same method synchronously on the UI thread.
    ''' </summary>
    Private Sub SetText(ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.OK.InvokeRequired Then
            Dim d As New SetCallback(AddressOf SetText)
            Me.Invoke(d, New Object() {[text]})
        Else
            ' When Lines has more than 101 elements, the text is rebuilt from element 1 through
            ' the second-to-last, dropping the oldest line and the final element. For example, 102
            ' elements (upper bound 101) keeps elements 1 to 100, then the new text is appended.
            Dim lines = LiveData.Lines
            If lines.GetUpperBound(0) > 100 Then         'Limit to 100 considered lines.
                LiveData.Text = ""                      ' Delete current entry
                Dim i As Integer
                For i = 1 To lines.GetUpperBound(0) - 1         ' removes top line
                    LiveData.Text = LiveData.Text + lines(i) + vbCrLf
                Next i
            End If
            LiveData.Text = LiveData.Text + [text]
            ' Moving the caret to the end and scrolling to it keeps the newest line in view.
            LiveData.SelectionStart = LiveData.Text.Length
            LiveData.ScrollToCaret()
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as SetText but for DVRTXT, which is kept to a few lines because SendEvent reads
    ''' DVRTXT.Lines back as the rows it transmits.
    ''' </summary>
    Private Sub SetDVR(ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.OK.InvokeRequired Then
            Dim d As New SetCallback(AddressOf SetDVR)
            Me.Invoke(d, New Object() {[text]})
        Else
            Dim lines = DVRTXT.Lines
            ' With five or more elements (upper bound 4 or more), elements 1 to ub-1 are kept. For
            ' example, five elements keeps 1 to 3, so after the new CRLF-terminated row there are
            ' four rows.
            If lines.GetUpperBound(0) > 3 Then         'Limit to 4 considered lines.
                DVRTXT.Text = ""                      ' Delete current entry
                Dim i As Integer
                For i = 1 To lines.GetUpperBound(0) - 1         ' removes top line
                    DVRTXT.Text = DVRTXT.Text + lines(i) + vbCrLf
                Next i
            End If
            DVRTXT.Text = DVRTXT.Text + [text]
        End If

    End Sub
    ''' <summary>
    ''' Delegate shape used to read a string value back through Invoke.
    ''' </summary>
    Delegate Function setCallback2(ByVal [text] As String) As String

    ''' <summary>
    ''' Sets the OK button caption from any thread. monitoring uses it to show the stop text, which
    ''' Monitor_FINISH, OK_Click and FormClosing then read as "monitor running".
    ''' </summary>
    Private Sub SetTextBTN(ByVal [text] As String)
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.OK.InvokeRequired Then
            Dim d As New SetCallback(AddressOf SetTextBTN)
            Me.Invoke(d, New Object() {[text]})
        Else
            OK.Text = [text]
        End If

    End Sub
    ''' <summary>
    ''' On the UI thread, returns the OK button caption directly.
    ''' </summary>
    Private Function GetTextBTN(ByVal [text] As String) As String
        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        Dim atext As String = ""
        If Me.OK.InvokeRequired Then
            Dim d As New setCallback2(AddressOf GetTextBTN)
            Me.Invoke(d, New Object() {[text]})
        Else
            atext = OK.Text
        End If

        Return atext
    End Function

    ''' <summary>
    ''' Startup sequence: shows WaitForm and polls the till for its licence about once a second. It
    ''' then auto-starts monitoring when the licence is valid and a DVR address and port are stored.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim running As Integer
        MyBase.OnLoad(e)


        Dim WAITFORM As New WaitForm()
        WAITFORM.Show()
        WAITFORM.Refresh()
        'LOAD LICENCES ALWAYS TIME!
        Check_Licences(True)

        WAITFORM.ProgressBar1.Value = 0
        running = 0
        ' Any exception raised by the checks or the progress bar ends the wait silently, and
        ' startup continues.
        Try
            ' The bar climbs 5 per pass, so there are at most 20 passes of about one second.
            ' Offline and empty replies leave ValidLicence untouched, so only a reachable till
            ' ends the wait early by setting running to 100.
            While (running < 100)
                Thread.Sleep(1000)
                Check_Licences(True)

                running += 5
                WAITFORM.ProgressBar1.Value = running
                If (ValidLicence.Text <> "") Then
                    running = 100
                End If
                WAITFORM.Refresh()
            End While
        Catch

        End Try
        WAITFORM.Close()


        ' The window is minimized whenever the licence and DVR settings are present, even if a
        ' monitor is already running.
        If ValidLicence.Text = "VALID LICENCE" AndAlso DVR_IP.Text <> "" AndAlso DVR_Port.Text <> "" Then
            If (OK.Text = "&Start Monitor") Then
                BackgroundProcess = New Thread(AddressOf monitoring)
                BackgroundProcess.Start()
            End If
            Me.WindowState = FormWindowState.Minimized
        End If
    End Sub
    ''' <summary>
    ''' Worker thread body. Connect blocks until the till closes the socket, a read fails or
    ''' apprunning leaves 1. The loop therefore reconnects about 3.6 seconds after each
    ''' disconnection for as long as apprunning stays 1.
    ''' </summary>
    Private Sub monitoring()

        SetTextBTN("&Stop Monitoring")

        ' The first journal request is sent immediately, before the first pause.
        Connect(EPOS_IP.Text, "data.xml?<GETJOURNAL>" + ControlChars.Lf + ControlChars.Cr)
        GetTextBTN("")

        While (apprunning = 1)
            If (apprunning = 1) Then
                Thread.Sleep(3600)
            End If

            Connect(EPOS_IP.Text, "data.xml?<GETJOURNAL>" + ControlChars.Lf + ControlChars.Cr)
            If (apprunning = 1) Then
                Thread.Sleep(3600)
            End If


        End While
    End Sub


    ''' <summary>
    ''' Opens one TCP session to the till, logs in if a till password is set, and requests the
    ''' journal. It then reads lines until the connection ends, showing each line and forwarding it
    ''' to the DVR.
    ''' </summary>
    Private Sub Connect(ByVal server As String, ByVal message As String)
        Dim stream As NetworkStream

        ' Fixed till port, the same one GetLicenceNo queries.
        Dim port As Int32 = 5559

        Try
            Dim ENDMESS As [Byte]()
            Dim LOGGEDIN As Boolean = False

            ' An empty TillPass means no login step, so the journal request is sent first.
            ' Otherwise the password command goes out first, and the journal request waits for the
            ' till's OK response.
            If (TillPass.Text = "") Then
                LOGGEDIN = True
            End If
            ' Prefer a using declaration to ensure the instance is Disposed later.
            Dim client As New System.Net.Sockets.TcpClient(server, port)


            ' Send the message to the connected TcpServer.
            If LOGGEDIN = False Then
                Dim autologin As String = "data.xml?<SETPASSWORD>" + TillPass.Text + "<SETPASSWORD>" + ControlChars.Cr
                ENDMESS = System.Text.ASCIIEncoding.ASCII.GetBytes(autologin)
            Else
                ENDMESS = System.Text.ASCIIEncoding.ASCII.GetBytes(message)
            End If


            ' Get a client stream for reading and writing.
            Try
                stream = client.GetStream()
                stream.Write(ENDMESS, 0, ENDMESS.Length)

                ' go into listen mode.
                ENDMESS = New [Byte](256) {}
                Dim responseData As [String] = String.Empty

                ' Each pass handles one read on its own, so a line split across two reads is
                ' processed as two separate pieces.
                While apprunning = 1

                    ' Enter the listening loop.
                    ' Read the first batch of the TcpServer response bytes.
                    Dim bytes As Int32 = stream.Read(ENDMESS, 0, ENDMESS.Length)
                    ' Zero bytes means the till closed the socket. This ends the session, so
                    ' monitoring reconnects.
                    If bytes = 0 Then Exit While
                    ' Decoded with the system default code page, and every œ produced by that
                    ' decoding is shown as £.
                    responseData = System.Text.Encoding.Default.GetString(ENDMESS, 0, bytes)
                    responseData = responseData.Replace("œ", "£")

                    Dim endln As Integer

                    ' endln is the end of the first line or, when there is no LF, the end of the
                    ' whole remaining buffer.
                    endln = responseData.IndexOf(ControlChars.Lf)
                    If (endln < 0) Then
                        endln = responseData.Length
                    End If

                    ' Consumes the buffer one line at a time. Every branch either recomputes endln
                    ' for the remainder or empties responseData, which is what ends this loop.
                    While (responseData <> "")
                        Dim responseline As String
                        responseline = responseData.Substring(0, endln)
                        If (endln = responseData.Length) Then
                            responseData = ""
                        Else
                            responseData = responseData.Substring(endln + 1)
                        End If

                        responseline = responseline.Replace(ControlChars.Cr, "")
                        ' Login accepted: the real journal request is sent and a fresh batch is
                        ' read, which replaces anything left in the current buffer.
                        If (responseline.Contains("<RESPONSE>OK</RESPONSE>")) Then
                            ENDMESS = System.Text.ASCIIEncoding.ASCII.GetBytes(message)
                            LOGGEDIN = True
                            stream.Write(ENDMESS, 0, ENDMESS.Length)

                            ENDMESS = New [Byte](256) {}

                            bytes = stream.Read(ENDMESS, 0, ENDMESS.Length)
                            responseData = System.Text.Encoding.Default.GetString(ENDMESS, 0, bytes)
                            responseData = responseData.Replace("œ", "£")
                            endln = responseData.IndexOf(ControlChars.Lf)
                            If (endln < 0) Then
                                endln = responseData.Length
                            End If

                        ElseIf (responseline.Contains("<FAILEDERROR error=" + """" + "EPASSWORD" + """" + ">")) Then
                            ' Password rejected: the value 3 stops this read loop and monitoring's
                            ' reconnect loop. The monitor must therefore be started again after
                            ' the password is corrected.
                            apprunning = 3
                            SetText("ICR Terminal Requires a password." + vbCrLf)
                            ' The message box runs on the worker thread and blocks it until
                            ' dismissed.
                            MsgBox("ICR Terminal requires a password. Please enter correct password in password box", MsgBoxStyle.Critical, "Password Error on EPOS Terminal")
                            responseData = ""

                        Else
                            ' Lines of 20 characters or fewer are neither shown nor forwarded.
                            If (responseline.Length > 20) Then
                                SetText(responseline + vbCrLf)
                                If (DVR_IP.Text <> "" AndAlso DVR_Port.Text <> "") Then

                                    ' Convert.ToInt32 throws on a non-numeric port. That exception
                                    ' is not caught by the inner handlers, so it passes through
                                    ' Finally to the outer Catch and ends the session.
                                    SendEvent(responseline, DVR_IP.Text, Convert.ToInt32(DVR_Port.Text), TraceBox4.Text)
                                End If
                            End If

                            endln = responseData.IndexOf(ControlChars.Lf)
                            If (endln < 0) Then
                                endln = responseData.Length
                            End If
                        End If

                    End While

                End While

            Catch e As ArgumentNullException
                ' Socket and null-argument errors during the session are reported as a lost
                ' connection. Finally then closes the stream and the client.
                SetText("Connection Lost" + vbCrLf)
            Catch e As System.Net.Sockets.SocketException
                SetText("Connection Lost" + vbCrLf)
            Finally
                stream.Close()
                client.Close()
            End Try
        Catch e As Exception
            ' Any other failure, including a failed connect, is reported here, and control returns
            ' to monitoring's loop.
            SetText("Till Disconnection - Probably Turned OFF" + vbCrLf + e.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Condenses one journal line into a DVR row and appends it to DVRTXT. It then sends ident
    ''' followed by the rows in DVRTXT as one UDP datagram and returns Nothing.
    ''' </summary>
    Private Function SendEvent(ByVal mydata As String, ByVal ipaddress As String, ByVal port As Integer, ByVal ident As String)
        Dim mybyte As [Byte]()
        ' Besides trimming trailing spaces, StripENDspace removes the Â in front of every £.
        Dim newact As String = StripENDspace(mydata)
        ' Removes every occurrence of the symbol typed in CurrSymbol, anywhere in the line.
        If (DitchCurrency.Checked = True) Then
            newact = newact.Replace(CurrSymbol.Text, "")
        End If

        Dim linex As Integer
        ' Only lines longer than 20 characters are reshaped; shorter ones go straight to padding.
        If (newact.Length > 20) Then

            ' The seven day-name blocks differ only in the name they shorten. Each one shortens
            ' the day and month names and then removes every occurrence of the last space-free
            ' token, not just the trailing one.
            If (newact.IndexOf("MONDAY") = 0) Then
                newact = newact.Replace("MONDAY", "MON")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                ' After that removal the text usually ends in a space, so StripGETendchrs returns
                ' Chr(255). In that case the Replace changes nothing, and the row is the stripped
                ' text padded to 19 characters plus that marker.
                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If
            If (newact.IndexOf("TUESDAY") = 0) Then
                newact = newact.Replace("TUESDAY", "TUE")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If
            If (newact.IndexOf("WEDNESDAY") = 0) Then
                newact = newact.Replace("WEDNESDAY", "WED")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If

            If (newact.IndexOf("THURSDAY") = 0) Then
                newact = newact.Replace("THURSDAY", "THU")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)
            End If

            If (newact.IndexOf("FRIDAY") = 0) Then
                newact = newact.Replace("FRIDAY", "FRI")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If
            If (newact.IndexOf("SATURDAY") = 0) Then
                newact = newact.Replace("SATURDAY", "SAT")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If

            If (newact.IndexOf("SUNDAY") = 0) Then
                newact = newact.Replace("SUNDAY", "SUN")
                newact = StripMonth(newact)
                Dim neword As String = StripGETendchrs(newact)
                newact = newact.Replace(neword, "")

                Dim ordnum As String = StripGETendchrs(newact)
                newact = StripENDjoin(StripENDspace(newact.Replace(ordnum, "")), ordnum)

            End If
            'FIND "SALE FINALISED"
            If newact.IndexOf("SALE FINALISED") = 0 Then
                ' Any line starting with this phrase collapses to the fixed label alone.
                newact = "SALE FINALISED"
            End If
            'FIND PICK count
            If newact.IndexOf("       CHECK PICKUP COUNT:") = 0 Then
                ' Keeps only the last token, right-aligned after the label. For example, a count
                ' of "7" gives "CHECK COUNT" padded to 19 characters plus "7".
                newact = StripENDjoin("CHECK COUNT", StripGETendchrs(newact))
            End If

            If newact.IndexOf("       CURRENT CHECK TOTAL") = 0 Then
                ' Same layout as the pickup count, with the total as the last token.
                newact = StripENDjoin("CHECK VAL", StripGETendchrs(newact))
            End If

            If newact.IndexOf("MODE CHANGE,") = 0 Then
                ' Skips the 12-character "MODE CHANGE," prefix and the character after it.
                newact = newact.Substring(13)
            End If

            ' Still too long: the line is split into its first word, middle and last token, then
            ' rebuilt within 20 characters.
            If newact.Length > 20 Then
                Dim firstword As String
                Dim endwords As String

                newact = StripSTARTspace(newact)
                firstword = StripGETfirst(newact)

                endwords = StripGETendchrs(newact)
                ' Removes the last token only if the text really ends with it, since the Chr(255)
                ' marker is never at the end.
                newact = StripENDspace(If(newact.EndsWith(endwords), newact.Substring(0, newact.Length - endwords.Length), newact))
                newact = StripSTARTspace(newact.Substring(firstword.Length))

                Dim stringiz As String


                ' Worked example: "COFFEE LARGE LATTE 2.50" gives firstword "COFFEE", middle
                ' "LARGE LATTE" and endwords "2.50". That is 18 plus 4, which is 22, so the row is
                ' too long.
                stringiz = StripENDjoin(firstword + " " + newact, endwords)


                If (stringiz.Length > 20) Then

                    ' With PriceFavours checked, the last token is dropped and the middle is cut
                    ' until the row fits. In the example, "COFFEE LARGE LATTE" is already 18
                    ' characters, so the price is simply omitted.
                    If (PriceFavours.Checked = True) Then
                        stringiz = firstword + " " + newact
                        While (stringiz.Length > 20 AndAlso newact <> "")
                            newact = newact.Substring(0, newact.Length - 1)
                            stringiz = firstword + " " + newact
                        End While
                    Else
                        ' Otherwise the last token is kept and the middle is cut. The example ends
                        ' as "COFFEE LARGE LAT2.50", because padding is only added below 20. If
                        ' the middle runs out first, Substring throws and the Catch keeps the last
                        ' row built, which can still exceed 20.
                        Try

                            While (stringiz.Length > 20)
                                newact = newact.Substring(0, newact.Length - 1)
                                stringiz = StripENDjoin(firstword + " " + newact, endwords)
                            End While
                        Catch ex As Exception

                        End Try
                    End If


                End If
                newact = stringiz

            End If
        End If

        ' StripFIXLEN pads but never truncates, so a row may be longer than 20 here. The send loop
        ' below cuts each row to 20.
        newact = StripFIXLEN(newact) + vbCrLf
        SetDVR(newact)

        Dim _line As String = ""
        ' Read back after SetDVR, so the array includes the row just added.
        Dim _dvrarray() As String = DVRTXT.Lines
        Dim sentmess As String = ident
        ' The last element of Lines is skipped. Because every row is appended with a trailing
        ' CRLF, that element is the empty text after the final break.
        For linex = 0 To _dvrarray.GetUpperBound(0) - 1
            _line = _dvrarray(linex)
            If (_line.Length > 20) Then
                _line = _line.Substring(0, 20)
            End If
            sentmess = sentmess & StripFIXLEN(_line)

        Next
        ' After the For loop, linex equals the number of rows written, and blank fields fill up to
        ' four. For example, two rows get two 20-space blocks, giving ident plus 80 characters.
        Do While linex < 4
            sentmess = sentmess + "                    "
            linex = linex + 1
        Loop
        sentmess = sentmess + vbCrLf

        ' ASCII encoding turns every non-ASCII character, such as £ or the Chr(255) marker, into a
        ' question mark.
        mybyte = System.Text.ASCIIEncoding.ASCII.GetBytes(sentmess)
        ' A new UdpClient is made for each event. Its constructor sets the default remote
        ' endpoint, so Send needs no address.
        Dim oUdpClient As New System.Net.Sockets.UdpClient(ipaddress, port)
        oUdpClient.Send(mybyte, mybyte.Length)
        oUdpClient.Close()

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first word after any leading spaces, ending at the first space. Empty or
    ''' all-space input returns Chr(255) instead of an empty string.
    ''' </summary>
    Public Shared Function StripGETfirst(ByVal str As String) As String
        Dim x As Integer
        Dim newstr As String
        newstr = ""

        str = StripSTARTspace(str)
        For x = 0 To str.Length - 1
            If str.Substring(x, 1) = " " Then
                Exit For
            Else
                newstr = newstr + str.Substring(x, 1)
            End If
        Next

        If newstr = "" Then
            newstr = Chr(255)
        End If

        Return newstr
    End Function
    ''' <summary>
    ''' Removes leading space characters only; tabs stay, and empty input comes back empty.
    ''' </summary>
    Public Shared Function StripSTARTspace(ByVal str As String) As String

        Dim barelen As Integer
        barelen = str.Length
        While barelen > 0
            If str.Substring(0, 1) = " " Then
                str = str.Substring(1)
                barelen = str.Length
            Else

                barelen = 0
            End If

        End While

        Return str
    End Function

    ''' <summary>
    ''' First drops the Â of every "Â£" pair while keeping the £, then trims trailing spaces. For
    ''' example, "Â£2.50  " becomes "£2.50".
    ''' </summary>
    Public Shared Function StripENDspace(ByVal str As String) As String

        While str.IndexOf("Â£") >= 0
            str = str.Substring(0, str.IndexOf("Â£")) + str.Substring(str.IndexOf("Â£") + 1)
        End While
        Dim barelen As Integer
        barelen = str.Length
        While barelen > 0
            If str.Substring(str.Length - 1) = " " Then
                str = str.Substring(0, str.Length - 1)
                barelen = str.Length
            Else

                barelen = 0
            End If

        End While

        Return str

    End Function
    ''' <summary>
    ''' Returns the trailing run of non-space characters, for example "TEA 1.20" gives "1.20". Empty
    ''' input or a trailing space returns Chr(255). A string with no space at all also yields
    ''' Chr(255): barelen is never reduced, so the string shrinks to empty and Substring(-1) throws
    ''' into the Catch.
    ''' </summary>
    Public Shared Function StripGETendchrs(ByVal str As String) As String

        Dim newstr As String
        newstr = ""

        Dim barelen As Integer
        barelen = str.Length
        Try
            While barelen > 0
                If str.Substring(str.Length - 1) = " " Then
                    barelen = 0
                Else
                    newstr = str.Substring(str.Length - 1) + newstr
                    str = str.Substring(0, str.Length - 1)

                End If

            End While
        Catch ex As Exception
            newstr = Chr(255)
        End Try


        If newstr = "" Then
            newstr = Chr(255)
        End If
        Return newstr

    End Function

    ''' <summary>
    ''' Pads str1 with spaces so that the pair fills exactly 20 characters. For example, "CHECK VAL"
    ''' (9) plus "12.50" (5) gets 6 spaces. At 20 or more characters, the two are joined with no
    ''' padding.
    ''' </summary>
    Public Shared Function StripENDjoin(ByVal str1 As String, ByVal str2 As String) As String

        'put str1 and str 2 together make string 20 long

        While str1.Length + str2.Length < 20
            str1 = str1 + " "
        End While

        Return (str1 + str2)


    End Function

    ''' <summary>
    ''' MAY is already three letters, so it has no entry. Replace is case-sensitive and applies
    ''' anywhere in the text, not only to date words.
    ''' </summary>
    Public Shared Function StripMonth(ByVal str As String) As String


        str = str.Replace("JANUARY", "JAN")
        str = str.Replace("FEBRUARY", "FEB")
        str = str.Replace("MARCH", "MAR")
        str = str.Replace("APRIL", "APR")
        str = str.Replace("JUNE", "JUN")
        str = str.Replace("JULY", "JUL")
        str = str.Replace("AUGUST", "AUG")
        str = str.Replace("SEPTEMBER", "SEP")
        str = str.Replace("OCTOBER", "OCT")
        str = str.Replace("NOVEMBER", "NOV")
        str = str.Replace("DECEMBER", "DEC")





        Return str

    End Function

    ''' <summary>
    ''' Pads with spaces to 20 characters and leaves longer text unchanged.
    ''' </summary>
    Public Shared Function StripFIXLEN(ByVal str As String) As String

        While str.Length < 20
            str = str + " "
        End While


        Return str

    End Function
    ''' <summary>
    ''' Returns UTF-16 little-endian bytes, two per character for characters in the Basic
    ''' Multilingual Plane.
    ''' </summary>
    Public Shared Function UnicodeStringToBytes(ByVal str As String) As Array

        Return System.Text.Encoding.Unicode.GetBytes(str)

    End Function

    ''' <summary>
    ''' Loads the settings stored under the key for this licence number. MessageReceived turns a
    ''' missing key or value into an empty string. Each assignment fires a change handler that runs
    ''' Writelicence, so saves happen while fields later in this list still hold their previous
    ''' values.
    ''' </summary>
    Private Function ReadLicence(ByVal licno As String)
        Dim keyname = "HKEY_CURRENT_USER\Software\MineDex\Licences\" + licno

        MessageReceived(1, Registry.GetValue(keyname, "Serial", ""))
        MessageReceived(2, Registry.GetValue(keyname, "TillPass", ""))
        MessageReceived(3, Registry.GetValue(keyname, "DVRIP", ""))
        MessageReceived(4, Registry.GetValue(keyname, "DVRport", ""))
        MessageReceived(5, Registry.GetValue(keyname, "CurrSymbol", ""))
        MessageReceived(6, Registry.GetValue(keyname, "HideCurrency", ""))
        MessageReceived(7, Registry.GetValue(keyname, "PriceFavours", ""))
        MessageReceived(15, Registry.GetValue(keyname, "TraceBox4", ""))

        Return Nothing
    End Function

    ''' <summary>
    ''' Always stores the serial under the current licence number. The other settings are stored
    ''' only while the label reads VALID LICENCE.
    ''' </summary>
    Private Function Writelicence()

        Dim keyname = "HKEY_CURRENT_USER\Software\MineDex\Licences\" + ICR_Licence.Text


        Registry.SetValue(keyname, "Serial", SerialNo.Text)

        If ValidLicence.Text = "VALID LICENCE" Then
            Registry.SetValue(keyname, "TillPass", TillPass.Text)
            Registry.SetValue(keyname, "DVRIP", DVR_IP.Text)
            Registry.SetValue(keyname, "DVRport", DVR_Port.Text)
            Registry.SetValue(keyname, "TraceBox4", TraceBox4.Text)
            Registry.SetValue(keyname, "CurrSymbol", CurrSymbol.Text)
            ' SetValue stores a Boolean as the string "True" or "False", which MessageReceived
            ' converts back.
            Registry.SetValue(keyname, "HideCurrency", DitchCurrency.Checked)
            Registry.SetValue(keyname, "PriceFavours", PriceFavours.Checked)

        End If
        Return Nothing


    End Function
    ''' <summary>
    ''' Routes a value into a form field by numeric code. Codes 1 to 7 and 15 are the stored
    ''' settings, and 20 to 22 are live text, connection status and licence status. Any other code
    ''' is ignored.
    ''' </summary>
    Public Sub MessageReceived(ByVal field As Integer, ByVal value As String)
        ' In VB an empty string also compares equal to Nothing, so this covers both cases.
        If value = Nothing Then
            value = ""
        End If

        Select Case (field)


            Case 1 'serial No
                SerialNo.Text = value
            Case 2
                TillPass.Text = value

            Case 3
                DVR_IP.Text = value
            Case 4
                DVR_Port.Text = value

            Case 5
                CurrSymbol.Text = value
            Case 6
                ' Empty text means unchecked. Other text converts implicitly to Boolean, so "True"
                ' and "False" work, while other words throw InvalidCastException.
                If value = Nothing Then
                    DitchCurrency.Checked = False
                Else
                    DitchCurrency.Checked = value
                End If

            Case 7
                If value = Nothing Then
                    PriceFavours.Checked = False
                Else
                    PriceFavours.Checked = value
                End If

            Case 15
                TraceBox4.Text = value

            Case 20 'an event
                LiveData.Text = LiveData.Text + value
            Case 21
                ConnStatus.Text = value
            Case 22
                ValidLicence.Text = value
            Case Else
        End Select


    End Sub
    ''' <summary>
    ''' Asks the till for its licence number and sets ConnStatus and ValidLicence from the answer.
    ''' DEMO is accepted without a serial check, and an offline or empty reply leaves ValidLicence
    ''' unchanged.
    ''' </summary>
    Private Sub Check_Licences(ByVal autocon As Boolean)
        Dim lic As String

        ' Starts at DISCONNECTED; every branch below overwrites it.
        ConnStatus.Text = "DISCONNECTED"

        ICR_Licence.Text = GetLicenceNo(EPOS_IP.Text, 5559)
        lic = ICR_Licence.Text
        If lic = "DEMO" Then
            ConnStatus.Text = "READY"
            ReadLicence(ICR_Licence.Text)
            ValidLicence.Text = "VALID LICENCE"
            Exit Sub
        End If
        If lic = "EPOS OFFLINE" Then
            ConnStatus.Text = "EPOS OFFLINE"
            Exit Sub
        End If
        If lic = "" Then
            ConnStatus.Text = "EPOS OFFLINE"
            Exit Sub
        End If

        ReadLicence(ICR_Licence.Text)
        Dim lictima As String
        ' ReadLicence runs first because it loads the SerialNo stored for this licence, which is
        ' the value checked here.
        lictima = ValidateLic(Convert.ToString(ICR_Licence.Text), Convert.ToString(SerialNo.Text))
        ValidLicence.Text = lictima
        If lictima = "VALID LICENCE" Then
            ConnStatus.Text = "READY"
        Else
            ConnStatus.Text = "INVALID EPOS"
        End If
    End Sub

    ''' <summary>
    ''' Sends GETVERSIONINFO to the till and returns the text between the LICENCENUMBER tags.
    ''' </summary>
    Private Function GetLicenceNo(ByVal server As String, ByVal port As Integer) As String

        Dim sReply As String

        sReply = String.Empty

        Try

            Dim stream As NetworkStream
            Dim client As New System.Net.Sockets.TcpClient(server, port)
            ' Send the message to the connected TcpServer.
            Dim myWriteBuffer As [Byte]() = System.Text.Encoding.ASCII.GetBytes("data.xml?<GETVERSIONINFO>" + ControlChars.Cr + ControlChars.Lf)
            Try
                ' SendTimeout is in milliseconds and applies only to the write; the reads have no
                ' timeout.
                client.SendTimeout = 5
                stream = client.GetStream()
                stream.Write(myWriteBuffer, 0, myWriteBuffer.Length)
                ' go into listen mode.
                myWriteBuffer = New [Byte](256) {}

                ' Read the first batch of the TcpServer response bytes.
                Dim bytes As Int32 = stream.Read(myWriteBuffer, 0, myWriteBuffer.Length)


                sReply = System.Text.Encoding.ASCII.GetString(myWriteBuffer, 0, bytes)
                ' Keeps reading until the closing tag arrives, since the reply can span several
                ' 257-byte reads.
                If (sReply.Contains("VERSIONINFO")) Then
                    While Not (sReply.Contains("/LICENCENUMBER>"))
                        bytes = stream.Read(myWriteBuffer, 0, myWriteBuffer.Length)
                        sReply = sReply + System.Text.Encoding.ASCII.GetString(myWriteBuffer, 0, bytes)
                    End While
                End If

                ' If either tag is missing, Substring throws, and the empty Catch leaves sReply as
                ' it was last assigned.
                Dim posstart As Integer
                posstart = sReply.IndexOf("</LICENCENUMBER>")
                sReply = sReply.Substring(0, posstart)
                ' 15 is the length of "<LICENCENUMBER>", so the result starts just after the
                ' opening tag.
                sReply = sReply.Substring(sReply.IndexOf("<LICENCENUMBER>") + 15)

            Catch exception As Exception

            End Try

            stream.Close()
            client.Close()
            Return sReply

        Catch

            ' Reached when the TcpClient constructor cannot connect to the till.
            sReply = "EPOS OFFLINE"

        End Try

    End Function
    ''' <summary>
    ''' Derives an expected 12-character serial from the licence number and compares it with the
    ''' stored serial. The result is returned as the status text shown in ValidLicence.
    ''' </summary>
    Private Function ValidateLic(ByVal licenceno As String, ByVal serialno As String)
        Dim licence1 As Decimal

        ' An empty serial is rejected before any arithmetic. A non-numeric licence number makes
        ' Convert.ToDecimal throw to the caller.
        If serialno = "" Then
            Return "BAD LICENCE KEY"
        End If
        licence1 = (Convert.ToDecimal(licenceno) * 3617 / 2014)
        Dim leftside As String
        Dim part2 As String
        ' leftside holds the truncated integer part. part2 becomes exactly four fraction digits:
        ' padded with zeros when shorter, cut when longer, and "0000" when the text has no ".".
        leftside = Convert.ToString(Int(licence1))
        part2 = Convert.ToString(licence1)
        If part2.IndexOf(".") > 0 Then
            Dim ob As Integer
            ob = part2.IndexOf(".") + 1
            part2 = part2.Substring(ob)
        Else
            part2 = "0000"
        End If
        If part2.Length = 0 Then
            part2 = "0000"
        Else
            If part2.Length = 1 Then
                part2 = part2 + "000"

            Else
                If part2.Length = 2 Then
                    part2 = part2 + "00"

                Else
                    If part2.Length = 3 Then
                        part2 = part2 + "0"
                    Else
                        part2 = part2.Substring(0, 4)
                    End If


                End If

            End If

        End If


        ' Left-padded to at least eight digits, so that positions 0 to 7 used below always exist.
        While leftside.Length < 8
            leftside = "0" + leftside
        End While

        ' Rearranges all eight integer digits (positions 7, 1, 3 to 5, 2, 6 and 0) and all four
        ' fraction digits into a 12-character string.
        Dim sernot = part2.Substring(3, 1) + leftside.Substring(7, 1) + leftside.Substring(1, 1) + part2.Substring(1, 1) + leftside.Substring(3, 3) + part2.Substring(0, 1) + leftside.Substring(2, 1) + leftside.Substring(6, 1) + part2.Substring(2, 1) + leftside.Substring(0, 1)
        ' The replacements run in sequence, so their order decides the result. Because 3→H runs
        ' before 6→3, original 3s end as H and original 6s end as 3. For the same reason, 1s end
        ' as 6 and 2s end as 4.
        sernot = sernot.Replace("0", "A")
        sernot = sernot.Replace("3", "H")
        sernot = sernot.Replace("6", "3")
        sernot = sernot.Replace("7", "M")
        sernot = sernot.Replace("8", "T")
        sernot = sernot.Replace("9", "C")
        sernot = sernot.Replace("1", "6")
        sernot = sernot.Replace("4", "J")
        sernot = sernot.Replace("5", "K")
        sernot = sernot.Replace("2", "4")

        ' Exact, case-sensitive comparison with the stored serial.
        If serialno = sernot Then
            Return "VALID LICENCE"
        Else
            Return "BAD LICENCE KEY"
        End If

    End Function
    Private Sub Key_Press(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    ''' <summary>
    ''' KeyPress handler for SerialNo. Setting Handled discards the typed character whenever the
    ''' licence is DEMO, empty, or longer than seven characters.
    ''' </summary>
    Private Sub Key_OnlyifLic(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If ICR_Licence.Text = "DEMO" Then
            e.Handled = True
            Exit Sub
        End If

        If ICR_Licence.Text.Length > 7 Then
            e.Handled = True
            Exit Sub
        End If
        If ICR_Licence.Text.Length = 0 Then
            e.Handled = True
            Exit Sub
        End If


    End Sub
    ''' <summary>
    ''' The caption is the state. The start caption rechecks the licence and starts a thread only if
    ''' it is valid; any other caption stops the monitor.
    ''' </summary>
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

        If (OK.Text = "&Start Monitor") Then
            Check_Licences(True)
            If (ValidLicence.Text = "VALID LICENCE") Then
                BackgroundProcess = New Thread(AddressOf monitoring)
                BackgroundProcess.Start()
            End If

        Else
            Monitor_FINISH()
        End If
    End Sub

    ''' <summary>
    ''' Monitor_FINISH restores the start caption and apprunning becomes 0. Either change makes
    ''' FormClosing allow the close instead of minimizing.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Monitor_FINISH()
        apprunning = 0
        Me.Close()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler ICR_Licence.KeyPress, New KeyPressEventHandler(AddressOf Key_Press)

        AddHandler SerialNo.KeyPress, New KeyPressEventHandler(AddressOf Key_OnlyifLic)


        ' The first space-separated token of the command line is the till address. A blank command
        ' line splits into one empty token, so the address falls back to loopback.
        Dim epost As String = Microsoft.VisualBasic.Command()
        Dim parts As String() = epost.Split(New Char() {" "c})
        If parts.Length > 0 Then
            Me.EPOS_IP.Text = parts(0)
        End If
        If EPOS_IP.Text = "" Then
            EPOS_IP.Text = "127.0.0.1"
        End If

        Dim ttf As Byte() = My.Resources.Erika_Type
        Dim privateFonts As New System.Drawing.Text.PrivateFontCollection()
        ' AddMemoryFont takes a raw pointer, so the byte array is pinned to keep the collector
        ' from moving it. The handle is freed only after the Font has been created.
        Dim pinned = System.Runtime.InteropServices.GCHandle.Alloc(ttf, System.Runtime.InteropServices.GCHandleType.Pinned)
        ' Create the memory font and load specific font into the font collection
        privateFonts.AddMemoryFont(System.Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(ttf, 0), ttf.Length)

        Dim myFont = New Drawing.Font(privateFonts.Families(0), 9, FontStyle.Regular, GraphicsUnit.Point)
        pinned.Free()
    End Sub

    ''' <summary>
    ''' Each settings change is saved immediately under the current licence number.
    ''' </summary>
    Private Sub DVR_Port_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DVR_Port.TextChanged
        Writelicence()
    End Sub


    ''' <summary>
    ''' Saving first stores a newly typed serial. Check_Licences then reloads it through ReadLicence
    ''' before validating, instead of overwriting it with the previously stored value.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Writelicence()
        Check_Licences(False)
    End Sub

    Private Sub TillPass_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TillPass.TextChanged
        Writelicence()

    End Sub

    Private Sub DVR_IP_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DVR_IP.TextChanged
        Writelicence()
    End Sub

    Private Sub TraceBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TraceBox4.TextChanged
        Writelicence()
    End Sub

    Private Sub TraceDetail1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Writelicence()
    End Sub

    Private Sub TraceDetail2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Writelicence()
    End Sub

    Private Sub TraceDetail3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Writelicence()
    End Sub

    Private Sub TraceDetail4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Writelicence()
    End Sub

    Private Sub LoginForm1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' While monitoring runs (apprunning 1 and the stop caption showing), closing the window only
    ''' minimizes it.
    ''' </summary>
    Private Sub LoginForm1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If apprunning = 1 AndAlso OK.Text <> "&Start Monitor" Then
            Me.WindowState = FormWindowState.Minimized
            e.Cancel = True


        End If

    End Sub

    Private Sub LiveData_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LiveData.TextChanged

    End Sub

    Private Sub DitchCurrency_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DitchCurrency.CheckedChanged
        Writelicence()
    End Sub

    Private Sub CurrSymbol_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CurrSymbol.TextChanged
        Writelicence()
    End Sub

    Private Sub PriceFavours_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PriceFavours.CheckedChanged
        Writelicence()
    End Sub

    Private Sub DVRTXT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DVRTXT.TextChanged

    End Sub

    Private Sub ConnStatus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnStatus.TextChanged

    End Sub

    Private Sub ValidLicence_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidLicence.TextChanged

    End Sub

    Private Sub UsernameLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UsernameLabel.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Writelicence()

    End Sub

    ''' <summary>
    ''' Rechecks without saving first, so ReadLicence reloads SerialNo and the other fields from the
    ''' registry, replacing any unsaved edits.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Check_Licences(False)
    End Sub
End Class
