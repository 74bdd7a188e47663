' Provides an AutoCAD dialog for assigning texture images to project materials, plus the command
' that opens it. The TRT command first runs the LISP function c:MATE11 and then shows the mate
' form modally. The form keeps two text files beside the add-in DLL in step. Line i of
' materiaisprojeto.txt names a material, and line i of passo.txt holds its texture path, so the
' two list boxes are matched only by index. Choosing a new texture rewrites that one line of
' passo.txt, reloads both lists and then runs c:MATE2.
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Application
Imports DC_NTex

Public Class mate
    ''' <summary>
    ''' Folder holding the add-in DLL, with the trailing backslash left when the DLL name is
    ''' removed; both text files are opened relative to it.
    ''' </summary>
    Private pastadomus As String
    Private localizacao As String
    Private passo As String
    Private contadorlist3 As String
    ''' <summary>
    ''' Index of the last selected material, held as a string and converted implicitly when assigned
    ''' back to SelectedIndex.
    ''' </summary>
    Private UltimaSelec As String
    Private novatext As String

    ''' <summary>
    ''' Calls a LISP function through AutoCAD, where the first text item of the buffer names the
    ''' function; 5100 (RTNORM) is the success code.
    ''' </summary>
    <DllImport("accore.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="acedInvoke")> _
    Private Shared Function acedInvoke(ByVal args As IntPtr, ByRef result As IntPtr) As Integer
    End Function

    Private Sub mate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        pastadomus = System.Reflection.Assembly.GetExecutingAssembly().Location
        ' Strips the file name only when the assembly is named tex13.dll.
        pastadomus = Replace(pastadomus, "tex13.dll", "")
        carregainicio()
        UltimaSelec = ListBox1.SelectedIndex
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' True when Dir finds a file whose name matches the last path segment, compared
    ''' case-insensitively; an empty path returns False without calling Dir.
    ''' </summary>
    Function FileExist(ByRef asPath As String) As Boolean
        If asPath = "" Then FileExist = False : Exit Function
        If UCase(Dir(asPath)) = UCase(TrimPath(asPath)) Then
            FileExist = True
        Else
            FileExist = False
        End If
    End Function
    ''' <summary>
    ''' Drops everything up to the first backslash until none is left, so "C:\a\b.jpg" becomes
    ''' "a\b.jpg" and then "b.jpg". An empty input shows a message box and returns an empty string.
    ''' </summary>
    Function TrimPath(ByVal asPath As String) As String
        Dim I As Short
        If Len(asPath) = 0 Then
            MsgBox("erro")
        End If
        Do
            I = InStr(asPath, "\")
            If I = 0 Then
                Exit Do
            Else
                asPath = Strings.Right(asPath, Len(asPath) - I)
            End If
        Loop
        TrimPath = asPath
    End Function
    Public Shared Sub chamamate2()
        Dim result As ResultBuffer = New ResultBuffer
        result.Add(New TypedValue(LispDataType.Text, "c:MATE2"))
        Dim rb As IntPtr = IntPtr.Zero
        Dim errCode As Integer = acedInvoke(result.UnmanagedObject, rb)
        result.Dispose()
        ' Any code other than RTNORM raises an exception.
        If errCode <> 5100 Then
            Throw New System.Exception("Something wrong")
        End If
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim selecao As String
        ' Copied before trocatextura because the reload inside it resets both the selection and
        ' UltimaSelec to the first material; this copy returns the user to the edited material.
        selecao = UltimaSelec
        trocatextura()
        ListBox1.SelectedIndex = selecao
        ' Runs only after passo.txt has been rewritten and reloaded.
        chamamate2()
    End Sub
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Dim FSO As Object
        Dim numero As Integer = 1
        FSO = CreateObject("Scripting.FileSystemObject")

        ' Mode 1 opens the file for reading. Lines are appended to ListBox3 without clearing it,
        ' and the selected material's index picks its texture path.
        With FSO.OpenTextFile(pastadomus & "passo.txt", numero)
            Do Until .AtEndOfStream = True
                Dim line As Object
                line = .ReadLine
                ListBox3.Items.Add(line)
            Loop
            Dim passo As String
            passo = ListBox1.SelectedIndex
            ' Throws if passo.txt has too few lines for the selected index.
            ListBox3.SelectedIndex = passo

            Dim arquivo As String
            arquivo = ListBox3.SelectedItem
            If arquivo IsNot Nothing AndAlso System.IO.File.Exists(arquivo.ToLower) Then
                ' Paths under the user's profile folder get a fixed label instead of the path, but
                ' the image still loads.
                If arquivo.ToLower.StartsWith(LCase(Environ("USERPROFILE"))) Then
                    PictureBox1.Image = Bitmap.FromFile(arquivo.ToLower)
                    Label2.Text = ("Localizado na Nuvem")
                Else
                    Label2.Text = arquivo.ToLower
                    PictureBox1.Image = Bitmap.FromFile(arquivo.ToLower)
                End If
            Else
                Label2.Text = ("Não existe arquivo de texturas!")
                PictureBox1.Image = Nothing
            End If
            UltimaSelec = ListBox1.SelectedIndex
            .Close()
        End With


    End Sub

    Sub trocatextura()
        Dim f As New FrmTex
        f.ShowDialog()
        ' Only a dr value of 1 applies the dialog's dirtx path; anything else leaves the lists and
        ' file unchanged.
        If f.dr = 1 Then
            novatext = f.dirtx
            Label2.Text = novatext
            PictureBox1.Image = Bitmap.FromFile(novatext)
            atualiza()
            ListBox1.SelectedIndex = UltimaSelec
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds passo.txt with the line at the selected material index replaced by novatext. The
    ''' counter starts at -1 and is raised before the comparison, so the first line is index 0; with
    ''' lines a, b, c and index 1 the result is a, novatext, c. The text is lowercased on write to
    ''' match the lowercase path checks on read.
    ''' </summary>
    Sub atualiza()
        Dim aquivosel As String
        aquivosel = ListBox3.SelectedItem.ToString
        Dim FSO2 As Object
        FSO2 = CreateObject("Scripting.FileSystemObject")
        Dim F2 As Object
        F2 = FSO2.OpenTextFile(pastadomus & "passo.txt", 1)
        Dim fname As String
        fname = ""
        Dim s As Integer
        Dim line As Object
        Dim path2 As Object
        Dim F21 As Object
        s = -1
        While Not F2.AtEndofStream = True
            line = F2.ReadLine : s = s + 1
            If s = ListBox1.SelectedIndex Then
                fname = fname & novatext & Environment.NewLine
            Else
                fname = fname & line & Environment.NewLine
            End If
        End While
        F2.Close()
        s = -1

        path2 = pastadomus & "passo.txt"
        Dim FSO21 As Object
        FSO21 = CreateObject("Scripting.FileSystemObject")
        ' True overwrites the existing file.
        F21 = FSO21.CreateTextFile(path2, True)
        F21.Write(fname.ToLower)
        F21.Close()
        carregainicio()
    End Sub
    ''' <summary>
    ''' Fills ListBox1 from materiaisprojeto.txt and ListBox3 from passo.txt, then selects the first
    ''' material and shows its texture. An empty materiaisprojeto.txt makes the selection at index 0
    ''' throw.
    ''' </summary>
    Sub carregainicio()
        ListBox1.Items.Clear()
        ListBox3.Items.Clear()
        Dim FSO As Object
        Dim F As Object
        Dim numero As Integer = 1
        FSO = CreateObject("Scripting.FileSystemObject")

        F = FSO.OpenTextFile(pastadomus & "materiaisprojeto.txt", numero)

        Do While Not F.AtEndofStream = True
            Dim line As Object
            line = F.ReadLine
            ListBox1.Items.Add(line)
        Loop
        ListBox1.SelectedIndex = 0
        F.close

        Dim FSO6 As Object
        Dim numero6 As Integer = 1
        contadorlist3 = 0
        FSO6 = CreateObject("Scripting.FileSystemObject")
        With FSO6.OpenTextFile(pastadomus & "passo.txt", numero6)
            Do Until .AtEndOfStream = True
                Dim line6 As Object
                line6 = .ReadLine
                ' Counts the lines of passo.txt, stored as a string.
                contadorlist3 = contadorlist3 + 1
                ListBox3.Items.Add(line6)
            Loop
            passo = ListBox1.SelectedIndex
            ListBox3.SelectedIndex = passo
            localizacao = ListBox3.SelectedItem
            If System.IO.File.Exists(localizacao.ToLower) Then
                Label2.Text = localizacao.ToLower
                PictureBox1.Image = Bitmap.FromFile(localizacao.ToLower)
            Else
                Label2.Text = "Não existe arquivo de texturas!"
                PictureBox1.Image = Nothing
            End If
            UltimaSelec = ListBox1.SelectedIndex
            .Close()
        End With
    End Sub
End Class
Public Class materiais
    <DllImport("accore.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="acedInvoke")> _
    Private Shared Function acedInvoke(ByVal args As IntPtr, ByRef result As IntPtr) As Integer
    End Function

    <CommandMethod("TRT")> _
    Public Shared Sub a()
        abretela()
    End Sub
    ''' <summary>
    ''' Uses the same acedInvoke pattern as chamamate2, calling c:MATE11.
    ''' </summary>
    Public Shared Sub chamaMate11()
        Dim result As ResultBuffer = New ResultBuffer
        result.Add(New TypedValue(LispDataType.Text, "c:MATE11"))
        Dim rb As IntPtr = IntPtr.Zero
        Dim errCode As Integer = acedInvoke(result.UnmanagedObject, rb)
        result.Dispose()
        If errCode <> 5100 Then
            Throw New System.Exception("Something wrong")
        End If
    End Sub
    ''' <summary>
    ''' c:MATE11 runs before the form opens, so a failure there stops the form from showing; the
    ''' form is disposed after the modal dialog closes.
    ''' </summary>
    Public Shared Sub abretela()
        chamaMate11()
        Dim frm As New mate
        frm.ShowDialog()
        frm.Dispose()
    End Sub
End Class
