Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading

' Test helper: starts the SQL Server stand-in (holding /tmp/port1433.lock) with a part's schema and
' its example data, and stops it at the end.
Public MustInherit Class SqlServerFixture
    Implements IDisposable
    ''' <summary>
    ''' Three levels above the test binaries; the stub SQL Server and each part's SQL scripts are
    ''' found under it.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))
    Private ReadOnly lock As FileStream, server As Process

    ''' <summary>
    ''' Op 2 is LOCK_EX, an exclusive lock that blocks until any other holder lets go, so fixtures
    ''' in separate test processes take port 1433 one at a time.
    ''' </summary>
    <DllImport("libc", SetLastError:=True)> Private Shared Function flock(fd As Integer, op As Integer) As Integer
    End Function

    Protected Sub New(part As String)
        ' FileShare.ReadWrite lets another process open the same file, so it waits in flock rather
        ' than failing to open.
        lock = New FileStream("/tmp/port1433.lock", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        flock(CInt(lock.SafeFileHandle.DangerousGetHandle()), 2)
        Dim db = Path.Combine(Path.GetTempPath(), part & "-" & Process.GetCurrentProcess().Id & ".db")
        ' The name carries the part and process id, and any old copy is deleted so the schema and
        ' example data load into an empty database.
        File.Delete(db)
        server = Process.Start(New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(Root, "stubs", "SqlServer", "bin", "SqlServer.exe"), db,
            Path.Combine(Root, part, "src", "Orcamento.sql"), Path.Combine(Root, part, "example", "dados.sql")}.Select(Function(s) """" & s & """"))) With {.UseShellExecute = False})
        ' Polls for up to 100 × 200 ms, 20 s, until port 1433 accepts a connection.
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", 1433)
                End Using
                Exit For
            Catch e As SocketException
                Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then server.Kill()
        server.WaitForExit(5000)
        ' Closing the stream releases the flock only after the server has stopped, so the next
        ' holder does not find port 1433 still in use.
        lock.Dispose()
    End Sub
End Class
