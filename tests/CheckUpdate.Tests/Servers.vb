Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' Fixture: the stand-in update servers (stubs/UpdateServers/serve.sh) on two free loopback ports, and
' install folders laid out by stubs/UpdateServers/install.sh; CheckUpdate.exe runs as its own process.
Public Class Servers
    Implements IDisposable
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "checkupdate-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../stubs/UpdateServers"))
    Public Ftp, Http As Integer
    Private ReadOnly serve As Process
    Private n As Integer

    Public Sub New()
        Directory.CreateDirectory(Root)
        Dim a As New TcpListener(IPAddress.Loopback, 0), b As New TcpListener(IPAddress.Loopback, 0)
        a.Start() : b.Start()
        Ftp = CType(a.LocalEndpoint, IPEndPoint).Port : Http = CType(b.LocalEndpoint, IPEndPoint).Port
        a.Stop() : b.Stop()
        serve = Start("bash", $"-c ""exec '{Stubs}/serve.sh' '{Root}/srv' {Ftp} {Http} > '{Root}/servers.log' 2>&1""")
        For Each port In {Ftp, Http}
            For i = 1 To 100
                Try
                    Using c As New TcpClient("127.0.0.1", port) : End Using
                    Exit For
                Catch ex As SocketException
                    Thread.Sleep(100)
                End Try
            Next
        Next
    End Sub

    Public Function ServerFile(edition As String) As String
        Return $"{Root}/srv/public_html/arquivos/cynevex2016/{edition}/atualizacynevex{edition(0)}.exe"
    End Function

    ' Lays out PARENT/CyneVex\<folder>; returns the install folder as PARENT/CyneVex/<folder> (a link to it).
    Public Function Install(folder As String) As String
        n += 1
        Dim parent = $"{Root}/i{n}"
        Start("bash", $"'{Stubs}/install.sh' '{parent}' {folder} {Ftp} {Http}").WaitForExit()
        Return $"{parent}/CyneVex/{folder}"
    End Function

    ' Starts CheckUpdate.exe as its user does, from the folder whose name ends in \<folder>, without MONO_IOMAP.
    Public Function Run(dir As String) As Process
        Dim i = dir.LastIndexOf("/")
        Dim psi As New ProcessStartInfo("mono", $"""{dir.Substring(0, i)}\{dir.Substring(i + 1)}/CheckUpdate.exe""") With {.UseShellExecute = False, .WorkingDirectory = Root}
        psi.EnvironmentVariables.Remove("MONO_IOMAP")
        Return Process.Start(psi)
    End Function

    ' A one-shot HTTP server on a free loopback port: reads a request, answers head and body, closes.
    Public Shared Function ServeOnce(head As String, body As Byte()) As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim t As New Thread(Sub()
                                Using c = l.AcceptTcpClient(), st = c.GetStream()
                                    Dim r As New StreamReader(st)
                                    Do While r.ReadLine() <> ""
                                    Loop
                                    Dim h = Text.Encoding.ASCII.GetBytes(head & vbCrLf & vbCrLf)
                                    st.Write(h, 0, h.Length)
                                    st.Write(body, 0, body.Length)
                                End Using
                                l.Stop()
                            End Sub) With {.IsBackground = True}
        t.Start()
        Return CType(l.LocalEndpoint, IPEndPoint).Port
    End Function

    ' A process named acad (a copy of sleep), standing for an open AutoCAD.
    Public Function Acad() As Process
        File.Copy("/bin/sleep", Root & "/acad", True)
        Return Start(Root & "/acad", "60")
    End Function

    Public Shared Function Start(file As String, args As String) As Process
        Return Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False})
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Start("kill", "-TERM " & serve.Id).WaitForExit()
        serve.WaitForExit(5000)
        Start("rm", $"-rf '{Root}'").WaitForExit()
    End Sub
End Class
