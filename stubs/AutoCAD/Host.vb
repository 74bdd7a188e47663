' AutoCAD stand-in: the host program. It opens a drawing file, loads a plug-in as NETLOAD does
' and runs one of its commands:  mono AutoCAD.exe <drawing file> <plug-in dll> <command>
' Drawing file (plain text, one item a line; '#' starts a comment; other lines are the drawing's,
' read by Core.Application.OpenDrawing):
'   setq NAME VALUE   sets the LISP symbol NAME to the string VALUE (the rest of the line)
'   defun NAME        the session defines the LISP function NAME (e.g. c:MATE2)
' An exception that the command lets out is written to standard error and the exit code is 1.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Namespace AutoCADHost
    Public Class Host
        <DllImport("accore.dll", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedPutSym(name As String, value As IntPtr) As Integer
        End Function

        <DllImport("accore.dll", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acedDefun(name As String, funcno As Integer) As Integer
        End Function

        ' Symbols of the last session, set to nil when the next one starts.
        Private Shared ReadOnly names As New List(Of String)

        Public Shared Function Main(args As String()) As Integer
            Return Run(args)
        End Function

        Public Shared Function Run(args As String()) As Integer
            If args.Length <> 3 Then
                Console.Error.WriteLine("usage: mono AutoCAD.exe <drawing file> <plug-in dll> <command>")
                Return 2
            End If
            Dim failed = False
            Dim onError As ThreadExceptionEventHandler = Sub(s, e) failed = Report(args(2), e.Exception)
            Try
                For Each n In names
                    acedPutSym(n, IntPtr.Zero)
                Next
                names.Clear()
                For Each line In File.ReadAllLines(args(0))
                    Dim w = line.Trim().Split(New Char() {" "c}, 3)
                    If w.Length < 2 Then Continue For
                    If w(0) = "setq" Then
                        Using rb As New ResultBuffer(New TypedValue(LispDataType.Text, If(w.Length > 2, w(2), "")))
                            acedPutSym(w(1), rb.UnmanagedObject)
                        End Using
                        names.Add(w(1))
                    ElseIf w(0) = "defun" Then
                        acedDefun(w(1), 0)
                        names.Add(w(1))
                    End If
                Next
                Autodesk.AutoCAD.ApplicationServices.Core.Application.OpenDrawing(args(0))
                Dim command As MethodInfo = Nothing
                For Each t In Assembly.LoadFrom(Path.GetFullPath(args(1))).GetTypes()
                    For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
                        Dim a = m.GetCustomAttribute(Of CommandMethodAttribute)()
                        If a IsNot Nothing AndAlso String.Equals(a.GlobalName, args(2), StringComparison.OrdinalIgnoreCase) Then command = m
                    Next
                Next
                If command Is Nothing Then
                    Console.Error.WriteLine("Unknown command: " & args(2))
                    Return 1
                End If
                AddHandler Application.ThreadException, onError
                command.Invoke(If(command.IsStatic, Nothing, Activator.CreateInstance(command.DeclaringType, True)), Nothing)
                ' The session goes on while a form of the plug-in is shown (modeless forms).
                Do While Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible)
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
            Catch ex As TargetInvocationException
                failed = Report(args(2), ex.InnerException)
            Catch ex As System.Exception
                failed = Report(args(2), ex)
            Finally
                RemoveHandler Application.ThreadException, onError
            End Try
            Return If(failed, 1, 0)
        End Function

        Private Shared Function Report(command As String, ex As System.Exception) As Boolean
            Console.Error.WriteLine("Command " & command & ": " & ex.ToString())
            Return True
        End Function
    End Class
End Namespace
