' Stand-in for the EPOS till's ICR terminal, so that DralaBex can be tried and tested without a till.
' It listens on 127.0.0.1:5559 and answers the commands LoginForm1 sends: GETVERSIONINFO with the
' licence number it is given, SETPASSWORD, and GETJOURNAL with the lines of a journal file, sent one
' at a time as a live journal prints them. It prints each command it receives.
' It holds no licence logic: the licence number is only what it is given, and it must be digits.
Module IcrTill

    Private Licence As String
    Private JournalFile As String
    Private Password As String = ""
    Private Const Refused As String = "<FAILEDERROR error=""EPASSWORD"">"

    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 OrElse args(0) = "" OrElse Not args(0).All(AddressOf Char.IsDigit) Then
            Console.Error.WriteLine("usage: IcrTill LICENCE JOURNALFILE [PASSWORD]   (LICENCE: the till's licence number, digits)")
            Return 2
        End If
        Licence = args(0)
        JournalFile = args(1)
        If args.Length > 2 Then Password = args(2)

        Dim listener As New TcpListener(IPAddress.Loopback, 5559)
        listener.Start()
        Console.WriteLine("ICR till stand-in listening on 127.0.0.1:5559")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim serving As New Thread(Sub() Serve(client))
            serving.IsBackground = True
            serving.Start()
        Loop
    End Function

    ' Reads commands ended by CR or LF and answers each, until the program closes the connection.
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim loggedIn As Boolean = (Password = "")
            Dim command As New StringBuilder()
            Try
                Do
                    Dim b As Integer = stream.ReadByte()
                    If b < 0 Then Exit Do
                    If b <> 13 AndAlso b <> 10 Then
                        command.Append(ChrW(b))
                        Continue Do
                    End If
                    If command.Length = 0 Then Continue Do
                    Dim text As String = command.ToString()
                    command.Clear()
                    Console.WriteLine(text)

                    If text = "data.xml?<GETVERSIONINFO>" Then
                        Send(stream, "<VERSIONINFO><LICENCENUMBER>" & Licence & "</LICENCENUMBER></VERSIONINFO>" & vbCrLf)
                        Exit Do
                    ElseIf text.StartsWith("data.xml?<SETPASSWORD>") Then
                        If text = "data.xml?<SETPASSWORD>" & Password & "<SETPASSWORD>" Then
                            loggedIn = True
                            Send(stream, "<RESPONSE>OK</RESPONSE>" & vbCrLf)
                        Else
                            Send(stream, Refused & vbCrLf)
                        End If
                    ElseIf text = "data.xml?<GETJOURNAL>" Then
                        If Not loggedIn Then
                            Send(stream, Refused & vbCrLf)
                        Else
                            For Each line As String In File.ReadAllLines(JournalFile)
                                Send(stream, line & vbCrLf)
                                Thread.Sleep(100)
                            Next
                        End If
                    End If
                Loop
            Catch ex As IOException
                ' The program closed the connection.
            End Try
        End Using
    End Sub

    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
