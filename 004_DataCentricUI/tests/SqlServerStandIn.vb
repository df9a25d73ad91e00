Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The SQL Server stand-in (stubs/SqlServer) started on a free loopback port over a temporary
''' database made from the given script; stopped and removed on Dispose.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    Private ReadOnly Server As Process
    ''' <summary>
    ''' The folder name uses the GUID's "N" format, so each instance gets its own directory under
    ''' the temp path; Dispose deletes it recursively.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sql-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ConnectionString As String

    Public Sub New(ByVal script As String)
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "schema.sql"), script)
        ' Binding to port 0 makes the operating system pick a free loopback port. The listener is
        ' stopped straight away so that the child process can bind that port itself.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()

        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binary's directory, one parent at a time, until it reaches a
        ' folder that contains "stubs".
        While Not Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim standIn As String = Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll")
        Server = Process.Start(New ProcessStartInfo("dotnet", """" & standIn & """ " & port & " """ & Path.Combine(Folder, "test.db") & """ """ & Path.Combine(Folder, "schema.sql") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Polls up to 100 times, 100 ms apart (about 10 seconds), until a TCP connect succeeds.
        ' The constructor finishes and sets the connection string even if no attempt connects.
        For i As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Pooling=false means that closing a connection really closes it, instead of keeping it
        ' open in a pool.
        ConnectionString = "Data Source=127.0.0.1," & port & ";Initial Catalog=test;User ID=test;Password=test;Pooling=false"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is called only while the process is still running. WaitForExit comes before the
        ' folder is deleted, so that the process has let go of the database file.
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
