' Test helper: finds the open forms of this process (message boxes included) and clicks their buttons.
Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Forms

Module UI
    ' Waits for a visible open form whose Text, message or any control's Text contains text.
    Function WaitForm(text As String, Optional timeoutMs As Integer = 20000) As Form
        Dim limit = DateTime.Now.AddMilliseconds(timeoutMs)
        Do
            For Each f In Forms()
                If f.Visible AndAlso Not f.IsDisposed AndAlso Texts(f).Exists(Function(s) s IsNot Nothing AndAlso s.Contains(text)) Then Return f
            Next
            If DateTime.Now > limit Then Return Nothing
            Thread.Sleep(100)
        Loop
    End Function

    ' Clicks the button captioned button ("&" ignored) on f's own thread; returns when the click is done
    ' or has opened another form (so a click that opens a modal dialog does not block the test).
    Sub Click(f As Form, button As String)
        Dim b = Find(f, button)
        If b Is Nothing Then Throw New ArgumentException("No button '" & button & "' on '" & f.Text & "'")
        Dim before = Forms()
        Dim ar = f.BeginInvoke(New MethodInvoker(AddressOf b.PerformClick))
        Dim limit = DateTime.Now.AddSeconds(20)
        Do Until ar.IsCompleted OrElse DateTime.Now > limit
            If Forms().Exists(Function(g) g.Visible AndAlso Not before.Contains(g)) Then Exit Do
            Thread.Sleep(50)
        Loop
    End Sub

    ' WaitForm(text), then Click(button); returns the form's title, message and control texts, one a line.
    Function Answer(text As String, button As String, Optional timeoutMs As Integer = 20000) As String
        Dim f = WaitForm(text, timeoutMs)
        If f Is Nothing Then Return Nothing
        Dim all = String.Join(vbLf, Texts(f).ToArray())
        Click(f, button)
        Return all
    End Function

    Private Function Forms() As List(Of Form)
        Do
            Try
                Dim l As New List(Of Form)
                For Each f As Form In Application.OpenForms
                    l.Add(f)
                Next
                Return l
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Private Function Texts(f As Form) As List(Of String)
        Dim l As New List(Of String) From {f.Text}
        ' Mono draws a message box's text itself, keeping it in this field
        Dim m = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If m IsNot Nothing Then l.Add(CStr(m.GetValue(f)))
        Try
            AddTexts(f, l)
        Catch ex As InvalidOperationException
        End Try
        Return l
    End Function

    Private Sub AddTexts(c As Control, l As List(Of String))
        For Each k As Control In c.Controls
            l.Add(k.Text)
            AddTexts(k, l)
        Next
    End Sub

    Private Function Find(c As Control, button As String) As Button
        For Each k As Control In c.Controls
            If TypeOf k Is Button AndAlso k.Text.Replace("&", "") = button Then Return k
            Dim r = Find(k, button)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function
End Module
