Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' Each test gets a fresh install folder from the shared Servers fixture. It then runs
''' CheckUpdate.exe as a separate process, answers its message boxes by clicking them on the
''' display, and checks which files the run left behind.
''' </summary>
Public Class CheckUpdateTests
    Implements IClassFixture(Of Servers)
    ''' <summary>
    ''' One instance is shared by every test in the class, so the ports and Root are common to all
    ''' tests; each Install call makes its own numbered parent folder.
    ''' </summary>
    Private ReadOnly s As Servers

    Public Sub New(s As Servers)
        Me.s = s
    End Sub

    ' xdotool's visible windows named like pattern (CheckUpdate runs in its own process on the same display).
    Private Shared Function Windows(pattern As String, Optional names As Boolean = False) As String
        ' The pattern is a regular expression matched against window names, and "." matches every
        ' named window. Without getwindowname the output is one window id per line; with it, "%@"
        ' prints the name of every window found.
        Dim p = Process.Start(New ProcessStartInfo("xdotool", $"search --onlyvisible --name ""{pattern}""" & If(names, " getwindowname %@", "")) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim o = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return o
    End Function

    ' Waits for the button captioned button (Mono's message boxes: Yes, No, OK), clicks it and waits for it to go;
    ' returns the names of the windows that were shown (titles, labels, buttons), one a line.
    Private Shared Function Press(button As String) As String()
        Dim id = ""
        For i = 1 To 200
            ' Polls 200 times at 100 ms, about 20 s in all; the ^ and $ anchors keep "No" from
            ' matching a longer name that merely contains it.
            id = Windows($"^{button}$").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
            If id IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Assert.True(id IsNot Nothing, "no button " & button)
        ' The names are taken before the click, so they describe the dialog being answered; they
        ' cover every visible window on the display.
        Dim shown = Windows(".", True).Split(vbLf)
        Servers.Start("xdotool", $"mousemove --window {id} 5 5 click 1").WaitForExit()
        For i = 1 To 100
            ' Waiting up to about 10 s for the button to go keeps a later Press from finding and
            ' clicking this same button again.
            If Not Windows($"^{button}$").Contains(id) Then Exit For
            Thread.Sleep(100)
        Next
        Return shown
    End Function

    Private Shared Function Bytes(file As String) As Byte()
        Try
            ' A missing file raises FileNotFoundException, which is an IOException, so absence
            ' comes back as Nothing for Assert.Null.
            Return IO.File.ReadAllBytes(file)
        Catch ex As IOException
            Return Nothing
        End Try
    End Function

    Private Shared Sub Ends(p As Process)
        Using p
            ' Every path, including No and Cancel, must end on its own within 20 s with exit code
            ' 0.
            If Not p.WaitForExit(20000) Then p.Kill() : Assert.Fail("CheckUpdate did not end")
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact> Sub Check_AsksWhenTheServerFileIsNew_NoExitsWithoutDownload()
        Dim dir = s.Install("cynevex16m")
        Dim p = s.Run(dir)
        Assert.Contains("Atualização do CyneVex", Press("No"))
        Ends(p)
        Assert.Null(Bytes(dir & "/atualizacynevexm.exe"))
        ' Answering No records no date, which is why the second run below is asked again.
        Assert.Null(Bytes(dir & "/CheckUpdate.txt"))
        ' Asked again; with AutoCAD open, Cancel on the warning leaves it open and downloads nothing.
        Dim acad = s.Acad()
        Try
            p = s.Run(dir)
            Press("Yes")
            Press("Cancel")
            Ends(p)
            ' Cancel on the open-AutoCAD warning must leave the acad process running.
            Assert.False(acad.HasExited)
        Finally
            acad.Kill()
        End Try
        Assert.Null(Bytes(dir & "/atualizacynevexm.exe"))
        Assert.Null(Bytes(dir & "/CheckUpdate.txt"))
    End Sub

    <Fact> Sub Download_SavesTheServerFileBesideTheProgramAndStartsIt()
        Dim dir = s.Install("cynevex16m")
        Dim acad = s.Acad()
        Dim p = s.Run(dir)
        Press("Yes")
        Try
            ' With acad open, the first OK answers a warning that also offers Cancel; acad must
            ' then end within 10 s.
            Assert.Contains("Cancel", Press("OK"))
            Assert.True(acad.WaitForExit(10000))
        Finally
            If Not acad.HasExited Then acad.Kill()
        End Try
        Dim shown = Press("OK")
        Assert.Contains("Download de Atualização", shown)
        Assert.Contains("Fazendo download da atualização...", shown)
        Ends(p)
        Assert.Equal(IO.File.ReadAllBytes(s.ServerFile("marceneiro")), Bytes(dir & "/atualizacynevexm.exe"))
        ' The installer stub writes installer.log beside the path it was started as, which lies in
        ' the parent folder; for example, "/r/i3/CyneVex/cynevex16m" gives "/r/i3/installer.log".
        Dim log = dir.Substring(0, dir.LastIndexOf("/CyneVex/")) & "/installer.log"
        ' The installer runs apart from CheckUpdate, so the log may appear only after CheckUpdate
        ' has ended.
        For i = 1 To 100
            If IO.File.Exists(log) Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Contains("atualizacynevexm.exe", IO.File.ReadAllText(log))
    End Sub

    ' A reply without a length gives the whole file; a connection dropped midway cancels the download.
    <Theory, InlineData("HTTP/1.0 200 OK", 1, "Download de Atualização"), InlineData("HTTP/1.1 200 OK{0}Content-Length: {1}", 2, "Abortado")>
    Sub Download_LengthUnknownOrConnectionDropped(head As String, part As Integer, title As String)
        Dim dir = s.Install("cynevex16m"), cfg = dir & "/CheckUpdate.exe.config"
        Dim file = IO.File.ReadAllBytes(s.ServerFile("marceneiro"))
        ' With part 1 the head has no placeholders, so String.Format leaves it unchanged and the
        ' whole file is sent. With part 2 the head claims the full length, but only half is sent:
        ' a 1000-byte file sends 500 bytes before the connection closes.
        Dim port = Servers.ServeOnce(String.Format(head, vbCrLf, file.Length), file.Take(file.Length \ part).ToArray())
        ' Points the download URL at the one-shot server instead of the fixture's HTTP port.
        IO.File.WriteAllText(cfg, IO.File.ReadAllText(cfg).Replace($":{s.Http}/", $":{port}/"))
        Dim p = s.Run(dir)
        Press("Yes")
        Assert.Contains(title, Press("OK"))
        Ends(p)
        Assert.Equal(If(part = 1, file, Nothing), Bytes(dir & "/atualizacynevexm.exe"))
        Assert.Equal(part = 1, Bytes(dir & "/CheckUpdate.txt") IsNot Nothing)
    End Sub

    <Fact> Sub Download_FileMissingOnTheHttpServer_ShowsTheErrorThenCancelled()
        Dim dir = s.Install("cynevex16m")
        Dim cfg = dir & "/CheckUpdate.exe.config"
        IO.File.WriteAllText(cfg, IO.File.ReadAllText(cfg).Replace($":{s.Http}/", $":{s.Http}/vazio/"))
        Dim p = s.Run(dir)
        Press("Yes")
        Assert.Contains("Error", Press("OK"))
        Assert.Contains("Abortado", Press("OK"))
        Ends(p)
        Assert.Null(Bytes(dir & "/atualizacynevexm.exe"))
        Assert.Null(Bytes(dir & "/CheckUpdate.txt"))
    End Sub

    ' Yes, then OK on the download's message: the date is kept only after a whole download.
    Private Shared Sub Update(p As Process)
        Press("Yes")
        Press("OK")
        Ends(p)
    End Sub

    <Fact> Sub Edition_IsTakenFromTheFolderName()
        ' The timestamp set here lets the test find its year in the date kept in CheckUpdate.txt.
        IO.File.SetLastWriteTime(s.ServerFile("design"), New Date(2001, 6, 15, 12, 0, 0))
        ' Edition d, the folder's last letter, must select atualizacynevexd.exe, the file
        ' ServerFile builds from "design".
        Dim dir = s.Install("cynevex16d")
        Update(s.Run(dir))
        Assert.NotNull(Bytes(dir & "/atualizacynevexd.exe"))
        Assert.Contains("2001", IO.File.ReadAllText(dir & "/CheckUpdate.txt"))
        dir = s.Install("cynevex16x")
        ' No edition is named x, so the run must end without any prompt and keep no date.
        Ends(s.Run(dir))
        Assert.Null(Bytes(dir & "/CheckUpdate.txt"))
    End Sub

    <Fact> Sub Date_KeptInCheckUpdateTxt_AsksAgainOnlyForANewerServerFile()
        Dim f = s.ServerFile("light")
        IO.File.SetLastWriteTime(f, New Date(2002, 6, 15, 12, 0, 0))
        Dim dir = s.Install("cynevex16l")
        Update(s.Run(dir))
        Dim kept = IO.File.ReadAllText(dir & "/CheckUpdate.txt")
        Assert.Contains("2002", kept)
        ' An unchanged server file must not prompt; a waiting box would make Ends time out.
        Ends(s.Run(dir))
        Assert.Equal(kept, IO.File.ReadAllText(dir & "/CheckUpdate.txt"))
        IO.File.SetLastWriteTime(f, New Date(2003, 6, 15, 12, 0, 0))
        Update(s.Run(dir))
        Assert.Contains("2003", IO.File.ReadAllText(dir & "/CheckUpdate.txt"))
    End Sub
End Class
