' Starts the ICR till stand-in (stubs/IcrTill) on 127.0.0.1:5559 for a test, and stops it after.
Public Class Till
    Implements IDisposable

    Public Const Licence As String = "1234567"
    Private ReadOnly stub As Process
    Private ReadOnly printed As New List(Of String)

    Public Sub New(ByVal journal As String(), Optional ByVal password As String = "")
        Dim journalFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(journalFile, journal)
        Dim dll As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "IcrTill", "bin", "Debug", "net10.0", "IcrTill.dll")
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} ""{2}"" {3}", dll, Licence, journalFile, password))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        stub = Process.Start(info)
        Dim reader As New Threading.Thread(
            Sub()
                Dim line As String = stub.StandardOutput.ReadLine()
                While line IsNot Nothing
                    SyncLock printed
                        printed.Add(line)
                    End SyncLock
                    line = stub.StandardOutput.ReadLine()
                End While
            End Sub)
        reader.IsBackground = True
        reader.Start()
        If Not WaitFor(Function() Commands.Count > 0, 30) Then Throw New Exception("the till stand-in did not start")
    End Sub

    ' What the stand-in printed: its start line, then each command it received.
    Public ReadOnly Property Commands As List(Of String)
        Get
            SyncLock printed
                ' A copy is returned so callers can search it without holding the lock while the
                ' reader thread adds lines.
                Return New List(Of String)(printed)
            End SyncLock
        End Get
    End Property

    Public Shared Sub ClearSettings()
        ' False means a missing key raises no error.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\MineDex\Licences\" & Licence, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        stub.Kill()
        ' Waiting for the exit lets the next test bind port 5559 again.
        stub.WaitForExit()
    End Sub
End Class
