' TRT and Trocar Textura through the AutoCAD stand-in's host, as a user runs them.
Imports System.Drawing
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports AutoCADHost
Imports Xunit

Public Class TrtTests
    ''' <summary>
    ''' The folder of the assembly that defines mate, with a trailing "/". passo.txt and
    ''' materiaisprojeto.txt are written here.
    ''' </summary>
    Shared ReadOnly bin As String = Path.GetDirectoryName(GetType(mate).Assembly.Location) & "/"
    Shared ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "textest") & "/"
    Shared ReadOnly passo As String = bin & "passo.txt"
    ' The user profile's path is longer than the other textures' paths.
    Shared ReadOnly perfil As String = dir & "perfil-do-usuario-na-nuvem"
    ''' <summary>
    ''' One texture path for each material in materiaisprojeto.txt. falta.png is never created, so
    ''' material 1 has a missing file.
    ''' </summary>
    Shared ReadOnly lines As String() = {dir & "madeira.png", dir & "falta.png", perfil & "/nuvem.png"}

    Public Sub New()
        Directory.CreateDirectory(perfil)
        ' Each texture is a 2×2 PNG; falta.png is left out.
        For Each f In {dir & "madeira.png", perfil & "/nuvem.png", dir & "nova.png"}
            Using b As New Bitmap(2, 2)
                b.Save(f, Imaging.ImageFormat.Png)
            End Using
        Next
        ' Pointing USERPROFILE at perfil puts nuvem.png, the texture of material 2, inside the
        ' user profile.
        Environment.SetEnvironmentVariable("USERPROFILE", perfil)
        File.WriteAllLines(bin & "materiaisprojeto.txt", {"MDF Carvalho", "Granito", "Laca"})
        File.WriteAllLines(passo, lines)
    End Sub

    Private Shared Function Drawing(ParamArray defuns As String()) As String
        Dim p = dir & "desenho.txt"
        ' Drawing("c:MATE11", "c:MATE2") writes the two lines "defun c:MATE11" and "defun
        ' c:MATE2".
        File.WriteAllLines(p, Array.ConvertAll(defuns, Function(d) "defun " & d))
        Return p
    End Function

    Private Shared Function Start(drawing As String) As Task(Of Integer)
        ' LongRunning asks for a dedicated thread, so the host's message loop does not tie up a
        ' thread-pool thread.
        Return Task.Factory.StartNew(Function() Host.Run({drawing, bin & "tex13.dll", "trt"}), TaskCreationOptions.LongRunning)
    End Function

    ' Selects a material as the user does; returns "selected index|Label2|picture shown".
    Private Shared Function Selecao(f As Form, Optional index As Integer = -1) As String
        ' All of it runs on the form's thread. Index -1 reads the current selection without
        ' changing it.
        Return CStr(f.Invoke(Function()
                                 Dim lb = CType(f.Controls("ListBox1"), ListBox)
                                 If index >= 0 Then lb.SelectedIndex = index
                                 Return lb.SelectedIndex & "|" & f.Controls("Label2").Text & "|" & (CType(f.Controls("PictureBox1"), PictureBox).Image IsNot Nothing)
                             End Function))
    End Function

    ' Trocar Textura on material 1: picks file in the file dialog and presses button (OK/Cancelar) in FrmTex.
    Private Shared Function Troca(drawing As String, file As String, button As String, ByRef err As String) As String
        ' The host's error output is collected in w and later added to err; Console.Error is
        ' restored after the run.
        Dim w As New StringWriter, old = Console.Error
        Console.SetError(w)
        Dim run = Start(drawing)
        ' The main form is found by a title equal to the first texture path.
        Dim f = UI.WaitForm(lines(0))
        ' Material 1 is the one with the missing texture.
        Selecao(f, 1)
        ' A real click's exception reaches Application.ThreadException (the host reports it); BeginInvoke would keep it
        Dim b = Find(Of Button)(f, Function(k) k.Text = "Trocar Textura")
        ' BeginInvoke returns at once, so the test thread can go on to answer the modal dialog the
        ' click opens; Invoke would block until that dialog closed.
        f.BeginInvoke(New MethodInvoker(Sub()
                                            Try
                                                b.PerformClick()
                                            Catch ex As Exception
                                                Application.OnThreadException(ex)
                                            End Try
                                        End Sub))
        Dim t = UI.WaitForm("Escolha a nova textura")
        UI.Click(t, "Procurar Textura")
        Dim d = UI.WaitForm("Nova textura")
        ' The file-name box is taken to be the ComboBox whose style is DropDown.
        d.Invoke(Sub() Find(Of ComboBox)(d, Function(k) k.DropDownStyle = ComboBoxStyle.DropDown).Text = file)
        UI.Click(d, "Open")
        UI.Click(t, button)
        Dim s = Selecao(f)
        ' No handle on passo.txt may stay open once the dialogs are done.
        Assert.Equal(0, Abertos(passo))
        UI.Click(f, "Finalizar")
        Assert.True(run.Wait(20000))
        Console.SetError(old)
        ' err holds the error output followed by "rc=" and the return code, so a clean run gives
        ' exactly "rc=0".
        err = w.ToString() & "rc=" & run.Result
        Return s
    End Function

    ' How many of this process's open files are file (from /proc/self/fd).
    Private Shared Function Abertos(file As String) As Integer
        ' ls -l prints each descriptor as a link "n -> target". The lines whose target is file are
        ' counted. This needs Linux's /proc.
        Dim p = Process.Start(New ProcessStartInfo("ls", "-l /proc/" & Process.GetCurrentProcess().Id & "/fd") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Return p.StandardOutput.ReadToEnd().Split(vbLf).Count(Function(l) l.EndsWith(" -> " & file))
    End Function

    ''' <summary>
    ''' Searches depth-first through nested controls and returns the first match of type T for which
    ''' ok is true, or Nothing. The recursive call infers T from ok.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(c As Control, ok As Func(Of T, Boolean)) As T
        For Each k As Control In c.Controls
            If TypeOf k Is T AndAlso ok(k) Then Return k
            Dim r = Find(k, ok)
            If r IsNot Nothing Then Return r
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TrtListaEMostraTexturas()
        Dim run = Start(Drawing("c:MATE11", "c:MATE2"))
        Dim f = UI.WaitForm(lines(0))
        Assert.Equal("MDF Carvalho,Granito,Laca", CStr(f.Invoke(Function() String.Join(",", CType(f.Controls("ListBox1"), ListBox).Items.Cast(Of String)()))))
        ' Material 0 starts selected and shows its own path with a picture; the missing file gives
        ' the message and no picture.
        Assert.Equal("0|" & lines(0) & "|True", Selecao(f))
        Assert.Equal("1|Não existe arquivo de texturas!|False", Selecao(f, 1))
        Assert.Equal("2|Localizado na Nuvem|True", Selecao(f, 2))
        Assert.Equal(0, Abertos(passo))
        UI.Click(f, "Finalizar")
        Assert.True(run.Wait(20000))
        Assert.Equal(0, run.Result)
    End Sub

    <Fact>
    Public Sub TrocarTexturaReescreveALinhaEChamaMate2()
        Dim err As String = Nothing
        Assert.Equal("1|" & dir & "nova.png|True", Troca(Drawing("c:MATE11", "c:MATE2"), dir & "nova.png", "OK", err))
        Assert.Equal({lines(0), dir & "nova.png", lines(2)}, File.ReadAllLines(passo))
        Assert.Equal("rc=0", err)
        ' Without c:MATE2 in the drawing, the same swap writes "Something wrong" to the error
        ' output and ends with 1.
        Troca(Drawing("c:MATE11"), dir & "nova.png", "OK", err)
        Assert.Contains("Something wrong", err)
        Assert.EndsWith("rc=1", err)
    End Sub

    <Fact>
    Public Sub CancelarNaoMudaNada()
        Dim err As String = Nothing
        Assert.Equal("1|Não existe arquivo de texturas!|False", Troca(Drawing("c:MATE11", "c:MATE2"), dir & "nova.png", "Cancelar", err))
        ' Cancelar leaves passo.txt exactly as the constructor wrote it.
        Assert.Equal(lines, File.ReadAllLines(passo))
        Assert.Equal("rc=0", err)
    End Sub

    <Fact>
    Public Sub SemMate11NaoAbreODialogo()
        Dim w As New StringWriter, old = Console.Error
        Console.SetError(w)
        ' Here the host runs on the test thread, because no dialog is expected. "TRT" in capitals
        ' reaches the same command as "trt".
        Dim rc = Host.Run({Drawing("c:MATE2"), bin & "tex13.dll", "TRT"})
        Console.SetError(old)
        Assert.Equal(1, rc)
        Assert.Contains("Something wrong", w.ToString())
        ' No form is left open after the failed run.
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub TrimPathEFileExist()
        Dim m As New mate
        ' Only the text after the last backslash is kept; a name with no backslash comes back
        ' unchanged.
        Assert.Equal("b.jpg", m.TrimPath("c:\a\b.jpg"))
        Assert.Equal("b.jpg", m.TrimPath("b.jpg"))
        ' FileExist is given backslash paths, so the temp folder's "/" is converted.
        Assert.True(m.FileExist(dir.Replace("/", "\") & "madeira.png"))
        Assert.False(m.FileExist(dir.Replace("/", "\") & "falta.png"))
        Assert.False(m.FileExist(""))
    End Sub
End Class
