' Scripting.FileSystemObject stand-in (the scripting runtime's COM object): opens and creates text
' files on real files, as CreateObject("Scripting.FileSystemObject") does on Windows.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    ' iomode: 1 ForReading, 2 ForWriting, 8 ForAppending
    Public Function OpenTextFile(path As String, Optional iomode As Integer = 1) As TextStream
        If iomode = 1 Then Return New TextStream(New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete))
        Return New TextStream(New FileStream(path, If(iomode = 8, FileMode.Append, FileMode.Create), FileAccess.Write, FileShare.ReadWrite))
    End Function

    Public Function CreateTextFile(path As String, Optional overwrite As Boolean = True) As TextStream
        Return New TextStream(New FileStream(path, If(overwrite, FileMode.Create, FileMode.CreateNew), FileAccess.Write, FileShare.ReadWrite))
    End Function
End Class

Public Class TextStream
    Private ReadOnly reader As StreamReader
    Private ReadOnly writer As StreamWriter

    Friend Sub New(s As FileStream)
        If s.CanRead Then reader = New StreamReader(s) Else writer = New StreamWriter(s)
    End Sub

    Public ReadOnly Property AtEndOfStream As Boolean
        Get
            Return reader.Peek() < 0
        End Get
    End Property

    Public Function ReadLine() As String
        Return reader.ReadLine()
    End Function

    Public Sub WriteLine(Optional text As String = "")
        writer.WriteLine(text)
    End Sub

    Public Sub Write(text As String)
        writer.Write(text)
    End Sub

    Public Sub Close()
        If reader IsNot Nothing Then reader.Close() Else writer.Close()
    End Sub
End Class
