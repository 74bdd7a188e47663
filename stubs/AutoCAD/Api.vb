' AutoCAD stand-in: the Runtime types and the LISP result buffer (ResultBuffer, TypedValue) that
' the plug-ins call. ResultBuffer.UnmanagedObject and ResultBuffer.Create use the resbuf layout of
' stubs/accore/accore.c: next pointer, restype (Short) at IntPtr.Size, value at 2 * IntPtr.Size
' (RTSTR 5005: pointer to a UTF-16 string).
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Enum LispDataType
        Text = 5005
        Nil = 5019
    End Enum
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
        Public Sub New(typeCode As Integer, Optional value As Object = Nothing)
            Me.TypeCode = CShort(typeCode) : Me.Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Implements IEnumerable, IDisposable
        Private ReadOnly items As New List(Of TypedValue)
        Private native As IntPtr

        <DllImport("accore.dll", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Function acutRelRb(rb As IntPtr) As Integer
        End Function

        Public Sub New(ParamArray values As TypedValue())
            items.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            items.Add(value)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function

        ' Reads a native resbuf chain; with autoDelete the chain is released here, once copied.
        Public Shared Function Create(unmanagedPointer As IntPtr, autoDelete As Boolean) As ResultBuffer
            If unmanagedPointer = IntPtr.Zero Then Return Nothing
            Dim rb As New ResultBuffer
            Dim p = unmanagedPointer
            Do Until p = IntPtr.Zero
                Dim code = Marshal.ReadInt16(p, IntPtr.Size)
                Dim v = Marshal.ReadIntPtr(p, 2 * IntPtr.Size)
                rb.Add(New TypedValue(code, If(code = Runtime.LispDataType.Text AndAlso v <> IntPtr.Zero, Marshal.PtrToStringUni(v), Nothing)))
                p = Marshal.ReadIntPtr(p)
            Loop
            If autoDelete Then acutRelRb(unmanagedPointer)
            Return rb
        End Function

        ' A native copy of the values, kept until the next call or Dispose.
        Public ReadOnly Property UnmanagedObject As IntPtr
            Get
                Free()
                For i = items.Count - 1 To 0 Step -1
                    Dim p = Marshal.AllocHGlobal(2 * IntPtr.Size + 8)
                    Marshal.WriteIntPtr(p, native)
                    Marshal.WriteInt16(p, IntPtr.Size, items(i).TypeCode)
                    Marshal.WriteIntPtr(p, 2 * IntPtr.Size, If(TypeOf items(i).Value Is String, Marshal.StringToHGlobalUni(items(i).Value), IntPtr.Zero))
                    native = p
                Next
                Return native
            End Get
        End Property

        Private Sub Free()
            Do Until native = IntPtr.Zero
                Dim n = Marshal.ReadIntPtr(native)
                Marshal.FreeHGlobal(Marshal.ReadIntPtr(native, 2 * IntPtr.Size))
                Marshal.FreeHGlobal(native)
                native = n
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Free()
        End Sub
    End Class
End Namespace
